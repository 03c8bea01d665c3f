' A Windows Forms window that repeatedly runs GenerujDokumenty.Generuj_Dokumenty on a timer while
' the TSB_C toolbar button is checked and at least one task button (TSB_F, TSB_I_PA, TSB_I_FZ,
' TSB_S, TSB_S_zeruj) is checked. The constructor registers the default settings, sets up the
' database connection and creates the stock SQL functions. Load then copies those settings into
' GenerujDokumenty's shared fields and starts Timer3. Timer3 performs one pass per interval, whose
' seconds come from NumericUpDown1 and are saved as Interwal, while Timer4 counts __czas down to
' show the time to the next pass. TSB_Wykonaj starts a pass at once through the same Tick handler.
Imports JK_Bibliotekax_3_5
Imports JK_Bibliotekax_3_5.Module_JK_Funkcje
Imports JK_Bibliotekax_3_5.Module_JK_Tabele
Imports JK_Bibliotekax_3_5.JK_Rejestry
Imports JK_Bibliotekax_3_5.Module_JK_Licencja
Imports JK_Bibliotekax_3_5.JK_Module1
Public Class Form_Fiskal
    ''' <summary>
    ''' Seconds left until the next pass as shown by Timer4; set to Timer3.Interval / 1000 in Load,
    ''' on an interval change and after each pass while watching is on.
    ''' </summary>
    Public __czas As Long
    ''' <summary>
    ''' True until Load has set NumericUpDown1 from the registry; while it is True,
    ''' NumericUpDown1_ValueChanged ignores the change.
    ''' </summary>
    Public _load As Boolean = True
    ''' <summary>
    ''' Set from JK_Czy_Demo in Load and checked again at the start of each timer3_Tick while it is
    ''' True.
    ''' </summary>
    Public demo As Boolean
    Private Sub Form_Fiskal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        JK_Status_Bar.Visible = True
        TSL_Status.Visible = True
        demo = JK_Czy_Demo()
        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)
        Me.Text = "Fiskalizator 2 [ver." & My.Application.Info.Version.ToString() & "]" & IIf(demo, "  wersja demo", "")
        ' On first run Interwal does not exist and is written as 2, so the default pass interval
        ' is two seconds.
        If Rejestr_Czy_jest("Interwal", False) = False Then Rejestr_Zapisz("Interwal", 2, False)
        ' _load is still True here, so this assignment does not make NumericUpDown1_ValueChanged
        ' rewrite the interval or the registry.
        NumericUpDown1.Value = Rejestr_Odczytaj("Interwal", False)
        ' Seconds to milliseconds: a stored 2 gives Interval 2000 and __czas 2, the starting value
        ' of the countdown label.
        Timer3.Interval = NumericUpDown1.Value * 1000
        __czas = Timer3.Interval / 1000
        _load = False
        ' Timer3 starts whatever TSB_C shows; after a completed pass timer3_Tick sets Enabled to
        ' TSB_C.Checked, so it keeps running only while watching is on.
        Timer3.Enabled = True
        If _Licencja_WersjaNr > 1 Then
            TSB_S.Visible = True
            TSB_S_zeruj.Visible = True
            ToolStripSeparator4.Visible = True
            ToolStripSeparator3.Visible = True

        Else
            TSB_S.Checked = False
            TSB_S.Enabled = False
            TSB_S.Visible = False
            TSB_S_zeruj.Checked = False
            TSB_S_zeruj.Enabled = False
            TSB_S_zeruj.Visible = False
            ToolStripSeparator4.Visible = False
            ToolStripSeparator3.Visible = False
        End If

        ' Each setting is a semicolon list split into a string array, e.g. D9;D10;D11 becomes
        ' {"D9", "D10", "D11"}.
        GenerujDokumenty.dostawa_presta_nazwa = Rejestr_Odczytaj("Dostawa Presta - nazwa", False).ToString.Split(";")
        GenerujDokumenty.dostawa_optima_nazwa = Rejestr_Odczytaj("Dostawa Optima - kod usługi", False).ToString.Split(";")
        GenerujDokumenty.platnosc_presta_nazwa = Rejestr_Odczytaj("Płatność Presta - nazwa", False).ToString.Split(";")
        GenerujDokumenty.platnosc_optima_FPL = Rejestr_Odczytaj("Płatność Optima - forma płatności", False).ToString.Split(";")
        GenerujDokumenty.platnosc_optima_kod_usl = Rejestr_Odczytaj("Płatność Optima - kod usługi", False).ToString.Split(";")


        ' Case-insensitive: Tak, TAK or tak give True; any other value, including an empty one,
        ' gives False.
        GenerujDokumenty._Do_RO = Rejestr_Odczytaj("Czy generować RO/ZI zamiast PA/FS <Tak/Nie>", False).ToString.ToUpper = "TAK"
        ' Semicolons become commas, so the default 3;10;18;19;4;2;16 is passed on as
        ' 3,10,18,19,4,2,16.
        GenerujDokumenty.ps_orders_current_state = Rejestr_Odczytaj("Statusu koszyka (ps_orders.current_state) przy którym importować do Optimy", False).ToString.Replace(";", ",")
        GenerujDokumenty.ilosc_dni_do_ro = Rejestr_Odczytaj("Data rezerwacji (RO) = data dokumentu + ilość dni", False)
        ' Only the text 1 selects 1; any other value, including 2 or an empty one, selects 2.
        GenerujDokumenty._Dokument_TypNB = IIf(Rejestr_Odczytaj("Dokumenty liczyć od 1 - netto, 2 - brutto", False).ToString.ToUpper = "1", 1, 2)
    End Sub
    ''' <summary>
    ''' Both timers follow TSB_C; turning it off also unchecks and disables every task button, so a
    ''' later pass through timer3_Tick generates nothing until buttons are checked again.
    ''' </summary>
    Private Sub TSB_C_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSB_C.Click
        Timer3.Enabled = TSB_C.Checked
        Timer4.Enabled = TSB_C.Checked
        If TSB_C.Checked = False Then
            TSB_F.Checked = False
            TSB_F.Enabled = False
            TSB_I_PA.Checked = False
            TSB_I_PA.Enabled = False
            TSB_I_FZ.Checked = False
            TSB_I_FZ.Enabled = False
            TSB_S.Checked = False
            TSB_S.Enabled = False
            TSB_S_zeruj.Checked = False
            TSB_S_zeruj.Enabled = False
        Else
            ' Turning watching on only re-enables the task buttons and leaves them unchecked.
            ' TSB_S and TSB_S_zeruj become enabled here even when Load hid them, but they stay
            ' invisible.
            TSB_F.Enabled = True
            TSB_I_PA.Enabled = True
            TSB_I_FZ.Enabled = True
            TSB_S.Enabled = True
            TSB_S_zeruj.Enabled = True
        End If
        ' E.g. TSB_C checked and TSB_F unchecked gives "Status  - czuwanie bez fiskalizacji ";
        ' TSB_F_Click builds the same text.
        TSL_Status.Text = "Status " & IIf(TSB_C.Checked, " - czuwanie " & IIf(TSB_F.Checked, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
    End Sub
    ''' <summary>
    ''' Each pair is a setting name and its default. The names that Form_Fiskal_Load reads must match
    ''' these character for character, or Load reads a missing key.
    ''' </summary>
    Public Sub New()

        ' To wywołanie jest wymagane przez projektanta.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' Zdefiniuj dodatkowe parametry
        DGV_Par_Dodatkowe = New ArrayList
        DGV_Par_Dodatkowe.Add(New String() {"Przy testach odczytaj ostatnie x zapisów", "1000"})
        DGV_Par_Dodatkowe.Add(New String() {"Doliczaj koszt pobrania do ceny towarów <Tak/Nie>", "Tak"})
        DGV_Par_Dodatkowe.Add(New String() {"id_shop - wliczaj transport", "2"})
        DGV_Par_Dodatkowe.Add(New String() {"Paragony od dnia (yyyy-mm-dd)", "2012-10-30"})
        DGV_Par_Dodatkowe.Add(New String() {"Generuj WZ do Paragonów", "NIE"})
        DGV_Par_Dodatkowe.Add(New String() {"PA/FA do bufora", "Tak"})
        ' Database entries hold four semicolon-separated fields in the order host, user, password,
        ' database name.
        DGV_Par_Dodatkowe.Add(New String() {"Sklep01", "host;użytkownik;hasło;nazwa bazy danych"})
        DGV_Par_Dodatkowe.Add(New String() {"Sklep02", "host;użytkownik;hasło;nazwa bazy danych"})
        DGV_Par_Dodatkowe.Add(New String() {"Sklep_FZ01", "host;użytkownik;hasło;nazwa bazy danych"})
        DGV_Par_Dodatkowe.Add(New String() {"Stany Magazynowe", "host;użytkownik;hasło;nazwa bazy danych"})
        DGV_Par_Dodatkowe.Add(New String() {"Magazyny firma 1", "MAG;MAG1"})
        DGV_Par_Dodatkowe.Add(New String() {"Magazyny firma 2", "MAG_A;MAG_B"})
        DGV_Par_Dodatkowe.Add(New String() {"Atrybut z wartością TAK oznaczający że należy wysyłać stan magazynowy", "wysylaj_stan"})
        DGV_Par_Dodatkowe.Add(New String() {"Wysyłaj stany z 1 lub 2 firm", "1"})
        DGV_Par_Dodatkowe.Add(New String() {"Oznaczaj pobrane dokumenty", "Tak"})
        DGV_Par_Dodatkowe.Add(New String() {"Kontroluj czy był pobrany dokument", "Tak"})
        ' These lists are split on semicolons in Load; the defaults have six delivery names and
        ' six delivery codes, four payment names and four payment forms, and seven payment codes.
        DGV_Par_Dodatkowe.Add(New String() {"Dostawa Presta - nazwa", "Poczta polska - Za pobraniem;Dostawa kurierem - Przedpłata;Poczta Polska - Przedpłata;Dostawa kurierem - za pobraniem;STELO;inne"})
        DGV_Par_Dodatkowe.Add(New String() {"Dostawa Optima - kod usługi", "D9;D10;D11;D12;D13;D13"})
        DGV_Par_Dodatkowe.Add(New String() {"Płatność Presta - nazwa", "Cash on delivery (COD);przelew na konto;Zapłać przy odbiorze;inne"})
        DGV_Par_Dodatkowe.Add(New String() {"Płatność Optima - forma płatności", "pobranie/gotówka;przedpłata;pobranie/gotówka;gotówka"})
        DGV_Par_Dodatkowe.Add(New String() {"Płatność Optima - kod usługi", "P1;P4;P6;P2;P3;P2;P1"})
        DGV_Par_Dodatkowe.Add(New String() {"Statusu koszyka (ps_orders.current_state) przy którym importować do Optimy", "3;10;18;19;4;2;16"})
        DGV_Par_Dodatkowe.Add(New String() {"Czy generować RO/ZI zamiast PA/FS <Tak/Nie>", "Tak"})
        DGV_Par_Dodatkowe.Add(New String() {"Symbol definicji dokumentu <RO/ZI>", "ZI"})
        DGV_Par_Dodatkowe.Add(New String() {"Dokumenty liczyć od 1 - netto, 2 - brutto", "2"})
        DGV_Par_Dodatkowe.Add(New String() {"Data rezerwacji (RO) = data dokumentu + ilość dni", "5"})

        ' These library flags are set before Ustal_Connection and the SQL calls below run.
        _Bledy_Do_Logu = True
        _Bledy_Do_Statusu = True
        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = True

        Module_JK_Tabele.Ustal_Connection(Me, True)
        ' Ustal_Connection receives the form; when Me.Tag then equals False, End stops the whole
        ' application before the form is shown, so Funkcje_SQL runs only when this check passes.
        If Me.Tag = False Then
            End
        End If

        ' Runs only after the connection step above, since Funkcje_SQL queries and changes the
        ' database.
        Dodaj_Tabele()
        Funkcje_SQL()
    End Sub


    ''' <summary>
    ''' The status text is saved first and restored at the end, so any status written during the
    ''' pass is replaced by the watching status. Timer3 is stopped during the pass, so the next
    ''' interval is counted from the end of the pass.
    ''' </summary>
    Private Sub timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Dim status As String = TSL_Status.Text
        Me.Refresh()

        Timer3.Enabled = False
        Label_kolejne.Visible = False
        ' While JK_Czy_Demo still reports demo, the pass ends here with Timer3 left disabled, so
        ' no further automatic pass runs until TSB_C enables the timer again.
        If demo = True Then
            demo = JK_Czy_Demo()
            If demo = True Then
                TSL_Status.Text = status
                Exit Sub
            End If
            JK_Kr(JK_Kr(CStr(Rejestr_Odczytaj("Parametry2", False)), False, ""), False, "")
        End If
        ' VB ranks = above Or, so the condition holds when any of the five task buttons is
        ' checked; a single call handles all selected tasks.
        If TSB_F.Checked Or TSB_I_PA.Checked Or TSB_I_FZ.Checked Or TSB_S.Checked Or TSB_S_zeruj.Checked = True Then GenerujDokumenty.Generuj_Dokumenty()
        If demo = True Then Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)
        ' Restarts the timer only while watching is on; a manual pass with TSB_C unchecked leaves
        ' it stopped.
        Timer3.Enabled = TSB_C.Checked
        If TSB_C.Checked = True Then
            Label_kolejne.Visible = True
            ' Resets the countdown to the full interval, e.g. an Interval of 2000 gives 2.
            __czas = Timer3.Interval / 1000
        End If
        TSL_Status.Text = status
    End Sub

    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        ' Skipped during Load, which sets the value from the registry and must not write it
        ' straight back.
        If _load = True Then Exit Sub
        ' A change takes effect at once and is saved as Interwal, e.g. 5 gives Interval 5000 and a
        ' countdown from 5.
        Timer3.Interval = NumericUpDown1.Value * 1000
        __czas = Timer3.Interval / 1000
        Rejestr_Zapisz("Interwal", NumericUpDown1.Value, False)
    End Sub

    Private Sub TSB_F_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSB_F.Click
        ' Only updates the status line; TSB_F.Checked itself is read in timer3_Tick on each pass.
        TSL_Status.Text = "Status " & IIf(TSB_C.Checked, " - czuwanie " & IIf(TSB_F.Checked, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        timer3_Tick(sender, e)
    End Sub

    ''' <summary>
    ''' Each tick shows __czas and then lowers it by one, e.g. after a reset to 2 the label shows 2,
    ''' then 1, then 0; timer3_Tick and interval changes reset it.
    ''' </summary>
    Private Sub timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        Label_kolejne.Text = "Kojejne drukowanie za " & __czas & " sekund."
        __czas -= 1
        Label_kolejne.Refresh()
    End Sub

    ''' <summary>
    ''' Creates five table-valued functions in dbo, only when sys.objects has no function of that
    ''' name. An existing function is never altered, so changes to the SQL text here reach only
    ''' databases where the function does not yet exist.
    ''' </summary>
    Public Sub Funkcje_SQL()
        Dim sql As String = ""
        Dim t As DataTable

        ' Looks the name up in sys.objects across all function type codes; an empty result means
        ' the function is absent and the CREATE below runs.
        t = Tabela_Select("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_Dostepne_MAG]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')", "", False, 0)
        If t.Rows.Count = 0 Then
            sql = "CREATE FUNCTION [dbo].[JK_Dostepne_MAG](@Data varchar(50), @MAG_ID int) " & vbNewLine
            sql &= "RETURNS TABLE" & vbNewLine
            sql &= "AS" & vbNewLine
            sql &= "Return" & vbNewLine
            sql &= "(" & vbNewLine
            ' TwI_Dostepne is quantity minus reservations, e.g. 10 in stock with 3 reserved gives
            ' 7.
            sql &= "SELECT  CDN.Towary.Twr_TwrId as Twr_TwrId, Magazyny.Mag_MagId as Mag_MagId, CDN.Towary.Twr_Kod as Twr_Kod, CDN.TwrIlosci.TwI_Ilosc - CDN.TwrIlosci.TwI_Rezerwacje AS TwI_Dostepne, CDN.TwrIlosci.TwI_Ilosc as TwI_Ilosc, CDN.TwrIlosci.TwI_Braki as TwI_Braki, CDN.TwrIlosci.TwI_Rezerwacje as TwI_Rezerwacje, CDN.TwrIlosci.TwI_Zamowienia as TwI_Zamowienia, Magazyny.Mag_Symbol as Mag_Symbol" & vbNewLine
            ' OSTSTANY finds, per product and warehouse, the latest TwI_Data on or before @Data,
            ' which CONVERT reads with style 102 (yyyy.mm.dd); joining back on product, warehouse
            ' and that date keeps only the stock row valid at @Data, and two rows sharing that
            ' latest date both come through.
            sql &= "FROM         CDN.TwrIlosci INNER JOIN (SELECT TwrIlosci_1.TwI_TwrId AS IDTOWARU, TwrIlosci_1.TwI_MagId AS MAGID, MAX(TwrIlosci_1.TwI_Data) AS OSTDATA FROM CDN.TwrIlosci AS TwrIlosci_1 INNER JOIN CDN.Magazyny AS Magazyny_1 ON Magazyny_1.Mag_MagId = TwrIlosci_1.TwI_MagId WHERE (TwrIlosci_1.TwI_Data <= CONVERT(DATETIME, @Data, 102)) GROUP BY TwrIlosci_1.TwI_TwrId, TwrIlosci_1.TwI_MagId) AS OSTSTANY ON OSTSTANY.IDTOWARU = CDN.TwrIlosci.TwI_TwrId AND OSTSTANY.OSTDATA = CDN.TwrIlosci.TwI_Data AND OSTSTANY.MAGID = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Magazyny AS Magazyny ON Magazyny.Mag_MagId = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Towary ON CDN.TwrIlosci.TwI_TwrId = CDN.Towary.Twr_TwrId" & vbNewLine
            ' This variant keeps the rows of one warehouse only.
            sql &= "WHERE Mag_MagId=@MAG_ID" & vbNewLine
            sql &= ")" & vbNewLine
            Tabela_WykonajPolecenie(sql, False, 0)
        End If

        t = Tabela_Select("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_Dostepne_MAG_TWR]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')", "", False, 0)
        If t.Rows.Count = 0 Then
            ' Same lookup and query as JK_Dostepne_MAG, narrowed to one product in one warehouse.
            sql = "CREATE FUNCTION [dbo].[JK_Dostepne_MAG_TWR](@Data varchar(50), @MAG_ID int, @Twr_ID int) " & vbNewLine
            sql &= "RETURNS TABLE" & vbNewLine
            sql &= "AS" & vbNewLine
            sql &= "Return" & vbNewLine
            sql &= "(" & vbNewLine
            sql &= "SELECT  CDN.Towary.Twr_TwrId as Twr_TwrId, Magazyny.Mag_MagId as Mag_MagId, CDN.Towary.Twr_Kod as Twr_Kod, CDN.TwrIlosci.TwI_Ilosc - CDN.TwrIlosci.TwI_Rezerwacje AS TwI_Dostepne, CDN.TwrIlosci.TwI_Ilosc as TwI_Ilosc, CDN.TwrIlosci.TwI_Braki as TwI_Braki, CDN.TwrIlosci.TwI_Rezerwacje as TwI_Rezerwacje, CDN.TwrIlosci.TwI_Zamowienia as TwI_Zamowienia, Magazyny.Mag_Symbol as Mag_Symbol" & vbNewLine
            sql &= "FROM         CDN.TwrIlosci INNER JOIN (SELECT TwrIlosci_1.TwI_TwrId AS IDTOWARU, TwrIlosci_1.TwI_MagId AS MAGID, MAX(TwrIlosci_1.TwI_Data) AS OSTDATA FROM CDN.TwrIlosci AS TwrIlosci_1 INNER JOIN CDN.Magazyny AS Magazyny_1 ON Magazyny_1.Mag_MagId = TwrIlosci_1.TwI_MagId WHERE (TwrIlosci_1.TwI_Data <= CONVERT(DATETIME, @Data, 102)) GROUP BY TwrIlosci_1.TwI_TwrId, TwrIlosci_1.TwI_MagId) AS OSTSTANY ON OSTSTANY.IDTOWARU = CDN.TwrIlosci.TwI_TwrId AND OSTSTANY.OSTDATA = CDN.TwrIlosci.TwI_Data AND OSTSTANY.MAGID = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Magazyny AS Magazyny ON Magazyny.Mag_MagId = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Towary ON CDN.TwrIlosci.TwI_TwrId = CDN.Towary.Twr_TwrId" & vbNewLine
            sql &= "WHERE TwI_TwrId=@Twr_ID and Mag_MagId=@MAG_ID" & vbNewLine
            sql &= ")" & vbNewLine
            Tabela_WykonajPolecenie(sql, False, 0)

        End If

        t = Tabela_Select("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_Dostepne_TWR]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')", "", False, 0)
        If t.Rows.Count = 0 Then
            ' Same query, narrowed to one product across all warehouses.
            sql = "CREATE FUNCTION [dbo].[JK_Dostepne_TWR](@Data varchar(50), @Twr_ID int) " & vbNewLine
            sql &= "RETURNS TABLE " & vbNewLine
            sql &= "AS" & vbNewLine
            sql &= "RETURN " & vbNewLine
            sql &= "(" & vbNewLine
            sql &= "SELECT  CDN.Towary.Twr_TwrId as Twr_TwrId, Magazyny.Mag_MagId as Mag_MagId, CDN.Towary.Twr_Kod as Twr_Kod, CDN.TwrIlosci.TwI_Ilosc - CDN.TwrIlosci.TwI_Rezerwacje AS TwI_Dostepne, CDN.TwrIlosci.TwI_Ilosc as TwI_Ilosc, CDN.TwrIlosci.TwI_Braki as TwI_Braki, CDN.TwrIlosci.TwI_Rezerwacje as TwI_Rezerwacje, CDN.TwrIlosci.TwI_Zamowienia as TwI_Zamowienia, Magazyny.Mag_Symbol as Mag_Symbol" & vbNewLine
            sql &= "FROM         CDN.TwrIlosci INNER JOIN (SELECT TwrIlosci_1.TwI_TwrId AS IDTOWARU, TwrIlosci_1.TwI_MagId AS MAGID, MAX(TwrIlosci_1.TwI_Data) AS OSTDATA FROM CDN.TwrIlosci AS TwrIlosci_1 INNER JOIN CDN.Magazyny AS Magazyny_1 ON Magazyny_1.Mag_MagId = TwrIlosci_1.TwI_MagId WHERE (TwrIlosci_1.TwI_Data <= CONVERT(DATETIME, @Data, 102)) GROUP BY TwrIlosci_1.TwI_TwrId, TwrIlosci_1.TwI_MagId) AS OSTSTANY ON OSTSTANY.IDTOWARU = CDN.TwrIlosci.TwI_TwrId AND OSTSTANY.OSTDATA = CDN.TwrIlosci.TwI_Data AND OSTSTANY.MAGID = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Magazyny AS Magazyny ON Magazyny.Mag_MagId = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Towary ON CDN.TwrIlosci.TwI_TwrId = CDN.Towary.Twr_TwrId" & vbNewLine
            sql &= "WHERE TwI_TwrId=@Twr_ID" & vbNewLine
            sql &= ")" & vbNewLine
            Tabela_WykonajPolecenie(sql, False, 0)
        End If

        t = Tabela_Select("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_Dostepne_not_MAG]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')", "", False, 0)
        If t.Rows.Count = 0 Then
            ' Same query, returning every warehouse except @MAG_ID.
            sql = "CREATE FUNCTION [dbo].[JK_Dostepne_not_MAG](@Data varchar(50), @MAG_ID int) " & vbNewLine
            sql &= "RETURNS TABLE " & vbNewLine
            sql &= "AS" & vbNewLine
            sql &= "RETURN " & vbNewLine
            sql &= "(" & vbNewLine
            sql &= "SELECT  CDN.Towary.Twr_TwrId as Twr_TwrId, Magazyny.Mag_MagId as Mag_MagId, CDN.Towary.Twr_Kod as Twr_Kod, CDN.TwrIlosci.TwI_Ilosc - CDN.TwrIlosci.TwI_Rezerwacje AS TwI_Dostepne, CDN.TwrIlosci.TwI_Ilosc as TwI_Ilosc, CDN.TwrIlosci.TwI_Braki as TwI_Braki, CDN.TwrIlosci.TwI_Rezerwacje as TwI_Rezerwacje, CDN.TwrIlosci.TwI_Zamowienia as TwI_Zamowienia, Magazyny.Mag_Symbol as Mag_Symbol" & vbNewLine
            sql &= "FROM         CDN.TwrIlosci INNER JOIN (SELECT TwrIlosci_1.TwI_TwrId AS IDTOWARU, TwrIlosci_1.TwI_MagId AS MAGID, MAX(TwrIlosci_1.TwI_Data) AS OSTDATA FROM CDN.TwrIlosci AS TwrIlosci_1 INNER JOIN CDN.Magazyny AS Magazyny_1 ON Magazyny_1.Mag_MagId = TwrIlosci_1.TwI_MagId WHERE (TwrIlosci_1.TwI_Data <= CONVERT(DATETIME, @Data, 102)) GROUP BY TwrIlosci_1.TwI_TwrId, TwrIlosci_1.TwI_MagId) AS OSTSTANY ON OSTSTANY.IDTOWARU = CDN.TwrIlosci.TwI_TwrId AND OSTSTANY.OSTDATA = CDN.TwrIlosci.TwI_Data AND OSTSTANY.MAGID = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Magazyny AS Magazyny ON Magazyny.Mag_MagId = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Towary ON CDN.TwrIlosci.TwI_TwrId = CDN.Towary.Twr_TwrId" & vbNewLine
            sql &= "WHERE Mag_MagId<>@MAG_ID" & vbNewLine
            sql &= ")" & vbNewLine
            Tabela_WykonajPolecenie(sql, False, 0)
        End If

        t = Tabela_Select("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_Dostepne_not_MAG_TWR]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')", "", False, 0)
        If t.Rows.Count = 0 Then
            sql = "CREATE FUNCTION [dbo].[JK_Dostepne_not_MAG_TWR](@Data varchar(50), @MAG_ID int, @TWR_ID int) " & vbNewLine
            sql &= "RETURNS TABLE " & vbNewLine
            sql &= "AS" & vbNewLine
            sql &= "RETURN " & vbNewLine
            sql &= "(" & vbNewLine
            sql &= "SELECT  CDN.Towary.Twr_TwrId as Twr_TwrId, Magazyny.Mag_MagId as Mag_MagId, CDN.Towary.Twr_Kod as Twr_Kod, CDN.TwrIlosci.TwI_Ilosc - CDN.TwrIlosci.TwI_Rezerwacje AS TwI_Dostepne, CDN.TwrIlosci.TwI_Ilosc as TwI_Ilosc, CDN.TwrIlosci.TwI_Braki as TwI_Braki, CDN.TwrIlosci.TwI_Rezerwacje as TwI_Rezerwacje, CDN.TwrIlosci.TwI_Zamowienia as TwI_Zamowienia, Magazyny.Mag_Symbol as Mag_Symbol" & vbNewLine
            ' Unlike the other four functions, this one filters the product inside OSTSTANY, so
            ' the latest-date grouping covers only @TWR_ID rows; the outer WHERE then drops
            ' @MAG_ID.
            sql &= "FROM         CDN.TwrIlosci INNER JOIN (SELECT TwrIlosci_1.TwI_TwrId AS IDTOWARU, TwrIlosci_1.TwI_MagId AS MAGID, MAX(TwrIlosci_1.TwI_Data) AS OSTDATA FROM CDN.TwrIlosci AS TwrIlosci_1 INNER JOIN CDN.Magazyny AS Magazyny_1 ON Magazyny_1.Mag_MagId = TwrIlosci_1.TwI_MagId WHERE (TwrIlosci_1.TwI_Data <= CONVERT(DATETIME, @Data, 102) and TwrIlosci_1.TwI_TwrId=@TWR_ID) GROUP BY TwrIlosci_1.TwI_TwrId, TwrIlosci_1.TwI_MagId) AS OSTSTANY ON OSTSTANY.IDTOWARU = CDN.TwrIlosci.TwI_TwrId AND OSTSTANY.OSTDATA = CDN.TwrIlosci.TwI_Data AND OSTSTANY.MAGID = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Magazyny AS Magazyny ON Magazyny.Mag_MagId = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Towary ON CDN.TwrIlosci.TwI_TwrId = CDN.Towary.Twr_TwrId" & vbNewLine
            sql &= "WHERE Mag_MagId<>@MAG_ID" & vbNewLine
            sql &= ")" & vbNewLine
            Tabela_WykonajPolecenie(sql, False, 0)
        End If
    End Sub
    Private Sub Dodaj_Tabele()

    End Sub

    ''' <summary>
    ''' Runs a pass at once through the Tick handler; afterwards Timer3 restarts only if TSB_C is
    ''' checked, and the countdown starts again from the full interval.
    ''' </summary>
    Private Sub TSB_Wykonaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSB_Wykonaj.Click
        timer3_Tick(sender, e)
    End Sub
End Class
