Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the program at the stand-ins that tests/run.sh loads (as stubs/start.sh does) and opens
''' its default window once; SQL helpers on the ERP database and the shop database.
''' </summary>
Public Module Srodowisko
    Private _Okno As Form_Fiskal
    Public ReadOnly Sklep As String() = {"localhost", "sklep", "sklep", "sklep"}

    ''' <summary>The program's default Form_Fiskal, shown (so loaded) at the first call.</summary>
    Public Function Okno() As Form_Fiskal
        If _Okno Is Nothing Then
            Environment.SetEnvironmentVariable("OPTIMA_STANDIN", "Host=localhost;Username=postgres;Database=CDN_Firma")
            Dim Ustawienia As New Dictionary(Of String, String) From {
                {"Serwer_Provider", "Npgsql"}, {"Serwer_Nazwa", "localhost"}, {"Serwer_Uzytkownik", "postgres"},
                {"Serwer_Baza_Akronim", "CDN_Firma"}, {"Serwer_Baza_Konfiguracja", "CDN_Firma2"},
                {"Sciezka_Optima", AppDomain.CurrentDomain.BaseDirectory}, {"Nakladka_Operator", "ADMIN"},
                {"Sklep01", String.Join(";", Sklep)}, {"Sklep_FZ01", String.Join(";", Sklep)}, {"Stany Magazynowe", String.Join(";", Sklep)},
                {"Czy generować RO/ZI zamiast PA/FS <Tak/Nie>", "Nie"}, {"Magazyny firma 1", "MAG"}, {"Magazyny firma 2", "MAG_B"}}
            For Each u In Ustawienia
                Rejestr_Zapisz(u.Key, u.Value, False)
            Next
            _Okno = Global.JK_Presta2OPT.My.MyProject.Forms.Form_Fiskal
            _Okno.Show()
        End If
        Return _Okno
    End Function

    Public Sub Optima(ByVal Sql As String, Optional ByVal Firma2 As Boolean = False)
        Tabela_WykonajPolecenie(Sql, Firma2, 0)
    End Sub

    Public Sub Sklep_Sql(ByVal Sql As String)
        Tabela_WykonajPolecenie_MySQL(Sql, Sklep(0), Sklep(1), Sklep(2), Sklep(3))
    End Sub

    Public Function Sklep_Select(ByVal Kolumny As String, ByVal Tabela As String, ByVal Warunek As String) As DataTable
        Return Tabela_Select_MySQL(Kolumny, Tabela, Warunek, "", Sklep(0), Sklep(1), Sklep(2), Sklep(3))
    End Function

    ''' <summary>Rows joined as "a|b;c|d", numbers in plain form.</summary>
    Public Function Tekst(ByVal t As DataTable) As String
        Return String.Join(";", t.Rows.Cast(Of DataRow).Select(Function(w) String.Join("|", w.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0.####", Globalization.CultureInfo.InvariantCulture), v.ToString)))))
    End Function

    ''' <summary>Empties the documents, items and the shop's tables.</summary>
    Public Sub Wyczysc()
        Okno()
        Optima("DELETE FROM cdn.TraNag; DELETE FROM cdn.TraElem; DELETE FROM cdn.Towary; DELETE FROM cdn.TwrCeny; DELETE FROM cdn.Kontrahenci WHERE Knt_KntId > 1; DELETE FROM cdn.Magazyny; DELETE FROM cdn.TwrIlosci; DELETE FROM cdn.DefAtrybuty; DELETE FROM cdn.TwrAtrybuty")
        For Each t In {"ps_orders", "ps_order_detail", "ps_carrier", "ps_address", "ps_product_attribute", "ps_stock_available", "delivery", "delivery_position", "product", "currency", "stany_magazynowe"}
            Sklep_Sql("DELETE FROM " & t)
        Next
    End Sub

    ''' <summary>Runs the checked tasks as a tick does behind the demo check, then unchecks them.</summary>
    Public Sub Uruchom(ByVal ParamArray Zadania() As ToolStripButton)
        For Each z In Zadania
            z.Checked = True
        Next
        GenerujDokumenty.Generuj_Dokumenty()
        For Each z In Zadania
            z.Checked = False
        Next
    End Sub
End Module
