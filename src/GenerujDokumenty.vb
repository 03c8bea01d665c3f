Imports JK_Bibliotekax_3_5

Module GenerujDokumenty
    ''' <summary>
    ''' Carrier names as stored in the shop. An entry's index selects the matching entry in
    ''' dostawa_optima_nazwa, so both arrays must keep the same length and order. Array.IndexOf
    ''' returns -1 for an unknown name, and reading the other array with -1 throws, which
    ''' Importuj_PA catches and logs.
    ''' </summary>
    Public dostawa_presta_nazwa() As String
    ''' <summary>
    ''' Product codes for delivery lines, read by the same index as dostawa_presta_nazwa. Dodaj_PA
    ''' uses the value as TowarKod. In the cost-allocation branch it is also the Twr_Kod whose price
    ''' is looked up.
    ''' </summary>
    Public dostawa_optima_nazwa() As String
    ''' <summary>
    ''' Payment names as they appear in the shop orders' payment column. The index found here is
    ''' kept in _platnosc and reused for platnosc_optima_FPL and platnosc_optima_kod_usl, so all
    ''' three arrays must stay aligned.
    ''' </summary>
    Public platnosc_presta_nazwa() As String
    ''' <summary>
    ''' Payment-form names that Dodaj_PA matches against FPl_Nazwa when it sets
    ''' Dokument.FormaPlatnosci.
    ''' </summary>
    Public platnosc_optima_FPL() As String
    ''' <summary>
    ''' Service product codes. When collection cost is folded into item prices, Dodaj_PA adds the
    ''' price of this product to the transport amount.
    ''' </summary>
    Public platnosc_optima_kod_usl() As String
    ''' <summary>
    ''' Pasted verbatim inside "current_state in (...)", so it must be a comma-separated list of
    ''' state ids; for example "2,3" gives "current_state in (2,3)".
    ''' </summary>
    Public ps_orders_current_state As String
    ''' <summary>
    ''' Created in LogowanieAutomatyczne. It opens a fresh session for every imported document and
    ''' for every new counterparty.
    ''' </summary>
    Private Login As CDNBase.ILogin
    ''' <summary>
    ''' Replaced by a new session for each order or delivery being imported. Dodaj_PA and Dodaj_FZ
    ''' add their objects to whichever session is current, and the calling import routine saves it.
    ''' </summary>
    Private Sesja As CDNBase.AdoSession
    ''' <summary>
    ''' Document collection created from the current Sesja. It is recreated together with Sesja, so
    ''' new documents land in the session that is later saved.
    ''' </summary>
    Private Dokumenty As CDNHlmn.DokumentyHaMag
    ''' <summary>
    ''' Counterparty for the document being built, shared between the lookup and creation steps of
    ''' Dodaj_PA and Dodaj_FZ.
    ''' </summary>
    Private Podmiot As CDNHeal.Kontrahent
    ''' <summary>
    ''' Inverted flag: a registry value of "TAK" (any case) gives False, so imported orders and
    ''' deliveries get W_Optimie=1; any other value gives True and marking is skipped. Read once
    ''' when the module initialises.
    ''' </summary>
    Public _bez_oznaczania_pobranych_dokumentow As Boolean = IIf(JK_Rejestry.Rejestr_Odczytaj("Oznaczaj pobrane dokumenty", False).ToString.ToUpper = "TAK", False, True)
    ''' <summary>
    ''' Inverted the same way. With "TAK" this is False, and the queries skip rows already marked
    ''' W_Optimie=1. Otherwise every row is read, and Importuj_PA instead limits itself to the
    ''' newest N orders.
    ''' </summary>
    Public _bez_kontroli_pobranych_dokumentow As Boolean = IIf(JK_Rejestry.Rejestr_Odczytaj("Kontroluj czy był pobrany dokument", False).ToString.ToUpper = "TAK", False, True)

    ''' <summary>
    ''' Filled by Generuj_Dokumenty from the registry keys Sklep01 and Sklep02. Each entry is an
    ''' array of four strings, passed as server, user, password and database name to the MySQL
    ''' helpers.
    ''' </summary>
    Public Tablica_Sklepow As New ArrayList
    ''' <summary>
    ''' Same four-field shape as Tablica_Sklepow, filled from Sklep_FZ01 only.
    ''' </summary>
    Public Tablica_Sklepow_FZ As New ArrayList
    ''' <summary>
    ''' Target databases for one stock routine. Each Wysylaj_* routine clears it and reloads its own
    ''' single entry from the registry before use.
    ''' </summary>
    Public Tablica_Stanow As New ArrayList
    ''' <summary>
    ''' Product codes already written to the shop during the current stock run. Wysylaj_Stany2
    ''' assigns the quantity the first time a code appears and adds to it afterwards. Cleared once
    ''' per run, before the first warehouse.
    ''' </summary>
    Private Stany_Wyslane As New HashSet(Of String)

    ''' <summary>
    ''' Set to True only when Generuj_Dokumenty catches an exception; nothing in this module resets
    ''' it.
    ''' </summary>
    Public GenerujDokumenty_BLAD As Boolean = False
    Public Form_Status As New JK_Bibliotekax_3_5.Form_Status

    ''' <summary>
    ''' Created in LogowanieAutomatyczne and released in Wylogowanie; Login is obtained from it.
    ''' </summary>
    Dim Application As CDNBase.Application = Nothing

    ''' <summary>
    ''' Logs in with the operator, password and database read from the registry, then opens the
    ''' first Sesja. Returns True only when the configured folder exists and both Login and
    ''' CreateSession succeed. Every failure is logged and gives False, and the status bar is
    ''' restored to the idle text in every case.
    ''' </summary>
    Function LogowanieAutomatyczne() As Boolean
        Form_Fiskal.Refresh()
        Form_Fiskal.TSL_Status.Text = "Logowanie do Optimy"
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

        Dim Sciezka_Optima As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj_Sciezka_Optima

        LogowanieAutomatyczne = False
        Try
            My.Application.DoEvents()
            Dim Opetator As String = JK_Rejestry.Rejestr_Odczytaj("Nakladka_Operator", False)
            ' The stored password is passed through JK_Kr before it is handed to Login.
            Dim Haslo As String = JK_Bibliotekax_3_5.JK_Kr(JK_Rejestry.Rejestr_Odczytaj("Nakladka_Haslo", False), False)
            ' The registry holds the database acronym with its prefix, and only the "CDN_" part is
            ' removed; for example "CDN_Firma" becomes "Firma".
            Dim Serwer As String = Replace(JK_Rejestry.Rejestr_Odczytaj("Serwer_Baza_Akronim", False), "CDN_", "")

            Application = New CDNBase.Application

            ' Both working-directory properties are switched to the configured folder before
            ' LockApp and Login run. If the folder is missing, Application is created but is
            ' neither locked nor logged in.
            If My.Computer.FileSystem.DirectoryExists(Sciezka_Optima) = True Then
                Environment.CurrentDirectory = Sciezka_Optima
                My.Computer.FileSystem.CurrentDirectory = Sciezka_Optima

                Application.LockApp(513, 5000)
                Login = Application.Login(Opetator, Haslo, Serwer)
                Sesja = Login.CreateSession

                LogowanieAutomatyczne = True
            Else
                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd! Nie znalazłem Optimy w katalogu : " & Sciezka_Optima)
            End If
        Catch Blad As Exception
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd logowania do Optimy!" & vbNewLine & vbNewLine & Blad.Message)
        End Try
        ' Idle text built from the two toolbar buttons. For example, TSB_C checked and TSB_F
        ' unchecked gives "Status  - czuwanie bez fiskalizacji ". When TSB_C is unchecked, TSB_F
        ' has no effect on the text. The same expression ends every long-running routine in this
        ' module.
        Form_Fiskal.TSL_Status.Text = "Status " & IIf(Form_Fiskal.TSB_C.Checked = True, " - czuwanie " & IIf(Form_Fiskal.TSB_F.Checked = True, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
    End Function

    ''' <summary>
    ''' Drops the login and unlocks the application. Any exception is swallowed, for example when
    ''' Application was never created, so this can run after a failed login. Sesja and Dokumenty are
    ''' left as they are.
    ''' </summary>
    Public Sub Wylogowanie()
        Try
            Login = Nothing
            Application.UnlockApp()
            Application = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Calls Fiskalizuj on each matching document through the current Sesja. After Importuj_PA,
    ''' that is the last per-order session. A failure on one document is logged and the loop moves
    ''' on to the next.
    ''' </summary>
    Private Sub Ufiskalnij()
        Form_Fiskal.Refresh()
        Form_Fiskal.TSL_Status.Text = "Fiskalizacja paragonów..."
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

        ' Created from the current Sesja; each document is then fetched through it by id.
        Dokumenty = Sesja.CreateObject("CDN.DokumentyHaMag")
        ' Selects type-305 documents that are not in the buffer, have a null TrN_DekId, are dated
        ' on or after the registry date, and have Rodzaj 305000, 305004 or 305008. Each must
        ' either not be fiscal yet or be fiscal with a recorded TrN_FiskalnaErr. The registry date
        ' is pasted in as text, so it must be in yyyy-mm-dd form.
        Dim Tablica = JK_Bibliotekax_3_5.Tabela_Select("TrN_TrnID, Trn_NumerPelny", "CDN.TraNag", "(TrN_Fiskalna=0 or ((NOT (TrN_FiskalnaErr IS NULL)) and TrN_Fiskalna=1)) and TrN_TypDokumentu=305 and TrN_Bufor=0 and TrN_DekId is  NULL  and TrN_DataDok>='" & JK_Rejestry.Rejestr_Odczytaj("Paragony od dnia (yyyy-mm-dd)", False).ToString.Trim & "' and TrN_Rodzaj in (305000, 305004, 305008) ")
        Form_Fiskal.TSL_Status.Text = "     liczba paragonów => " & Tablica.Rows.Count
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

        Dim wiersz_t As DataRow
        Dim Dokument As CDNHlmn.IDokumentHaMag
        For Each wiersz_t In Tablica.Rows
            My.Application.DoEvents()
            Form_Fiskal.TSL_Status.Text = "Fiskalizacja paragonu : " & wiersz_t("Trn_NumerPelny")
            Form_Fiskal.TS_Lewy.Refresh()
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
            Try
                ' Each document is fetched by its TrN_TrnID. A failed lookup throws into the same
                ' Catch as a failed Fiskalizuj, so that document is only logged.
                Dokument = Dokumenty.Item("TrN_TrnID = " & wiersz_t("TrN_TrnID"))
                Dokument.Fiskalizuj()
            Catch Blad As Exception
                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd fiskalizacji dokumentu (Dokument.Fiskalizuj()) : " & wiersz_t("Trn_NumerPelny") & vbNewLine & vbNewLine & Blad.Message)
            End Try

        Next

        Form_Fiskal.TSL_Status.Text = "Status " & IIf(Form_Fiskal.TSB_C.Checked = True, " - czuwanie " & IIf(Form_Fiskal.TSB_F.Checked = True, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
    End Sub

    ' ***************************************************************************************
    ' ***************************************************************************************
    '
    '                          Procedury do importu paragonów
    '
    ' ***************************************************************************************
    ' ***************************************************************************************
    Private Sub Importuj_PA()
        ' Imports shop orders as sale documents. For each shop in Tablica_Sklepow it reads the
        ' matching orders and gathers each order's lines, carrier and payment. It builds the
        ' document with Dodaj_PA in a fresh session and saves it only if no step has cleared
        ' czy_zapisac_sesje. A saved order is then marked in the shop, unless marking is disabled.
        Form_Fiskal.Refresh()
        Form_Fiskal.TSL_Status.Text = "Importowanie paragonów..."
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

        ' A registry value of "TAK" makes Dodaj_PA set GenerujWZ on documents that are not
        ' buffered.
        Dim czy_generowac_wz_do_pa As Boolean = (JK_Rejestry.Rejestr_Odczytaj("Generuj WZ do Paragonów", False).ToString.ToUpper = "TAK")

        Dim czy_zapisac_sesje As Boolean = False


        For Each Sklep As Object In Tablica_Sklepow
            My.Application.DoEvents()
            Form_Fiskal.TSL_Status.Text = "Łączenie z bazą : " & Sklep(3).ToString
            Form_Fiskal.TS_Lewy.Refresh()
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

            ' ***************************************************************************************
            Dim Tablica As DataTable = Nothing

            ' With control disabled, the query drops the w_optimie filter and returns only the
            ' newest orders; a registry value of 5 gives "id_order DESC LIMIT 5". With control
            ' enabled, it reads every unmarked order in the states listed in
            ' ps_orders_current_state, in no particular order.
            Tablica = Tabela_Select_MySQL("id_address_invoice, id_carrier, id_shop, id_order , id_customer, payment ,module ,reference ,total_shipping, total_discounts, total_products_wt, total_products", "ps_orders", IIf(_bez_kontroli_pobranych_dokumentow = True, "", " w_optimie<>1 and ") & " (current_state in (" & ps_orders_current_state & "))", IIf(_bez_kontroli_pobranych_dokumentow = True, "id_order DESC LIMIT " & JK_Rejestry.Rejestr_Odczytaj("Przy testach odczytaj ostatnie x zapisów", False).ToString, ""), Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)

            Form_Fiskal.TSL_Status.Text = "Importowanie paragonów z bazy " & Sklep(3).ToString
            Form_Fiskal.TS_Lewy.Refresh()
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

            ' ***************************************************************************************

            Dim Ilosc_rekordow As Integer = Tablica.Rows.Count
            Dim Ilosc_importowac As Integer = 0

            If Ilosc_rekordow > 0 Then


                Dim wiersz_t As DataRow

                Dim id_order As String         ' id paragonu z tabeli order_
                Dim _dostawa As ArrayList
                Dim _platnosc As ArrayList


                For Each wiersz_t In Tablica.Rows
                    My.Application.DoEvents()
                    ' Reset for every order. The carrier step, the payment step and Dodaj_PA can
                    ' each clear it to stop the save.
                    czy_zapisac_sesje = True

                    ' A new session per order keeps each order's objects apart, so the Save below
                    ' commits only this order. A rejected order's document stays in a session that
                    ' is never saved.
                    Sesja = Login.CreateSession
                    Dokumenty = Sesja.CreateObject("CDN.DokumentyHaMag")

                    id_order = wiersz_t("id_order")

                    Ilosc_importowac = Ilosc_importowac + 1

                    Form_Fiskal.TSL_Status.Text = "Importowanie PA z bazy " & Sklep(3).ToString & "(id_order = " & id_order & ") (" & Ilosc_importowac & " z " & Ilosc_rekordow & ")"
                    Form_Fiskal.TS_Lewy.Refresh()
                    JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

                    Dim Array_Pozycje As ArrayList
                    Dim id_carrier As String
                    ' ***************************************************************************************
                    Array_Pozycje = New ArrayList
                    _dostawa = New ArrayList
                    _platnosc = New ArrayList
                    ' ***************************************************************************************

                    Dim Rabat_pozycji As Double

                    ' szukanie pozycji dokumentu
                    Dim Tablica_Pozycje As DataTable = Tabela_Select_MySQL("product_reference, unit_price_tax_incl , product_quantity", "ps_order_detail", "id_order=" & id_order, "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)

                    ' pakowanie pozycji do tablicy "Array_Pozycje"
                    Rabat_pozycji = 0.0
                    Dim wiersz_tp As DataRow
                    For Each wiersz_tp In Tablica_Pozycje.Rows
                        My.Application.DoEvents()
                        ' Each line is stored as {product_reference, unit_price_tax_incl,
                        ' discount, product_quantity}, and Dodaj_PA reads the entries by these
                        ' positions. The discount slot is always 0 here.
                        Array_Pozycje.Add(New Object() {wiersz_tp("product_reference"), wiersz_tp("unit_price_tax_incl"), Rabat_pozycji, wiersz_tp("product_quantity")})
                    Next

                    ' szukanie formy dostawy
                    id_carrier = wiersz_t("id_carrier")
                    Dim Tabela_carrier As DataTable = Tabela_Select_MySQL("name,id_carrier", "ps_carrier", "id_carrier=" & id_carrier, "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)

                    ' spisanie transportu do tablicy "_dostawa"
                    If Tabela_carrier.Rows.Count > 0 Then
                        Try
                            ' The shop's carrier name is looked up in dostawa_presta_nazwa, and
                            ' the same index picks the product code, giving the entry {code,
                            ' total_shipping}. An unmapped name gives index -1, and the read
                            ' throws.
                            _dostawa.Add(New Object() {dostawa_optima_nazwa(Array.IndexOf(dostawa_presta_nazwa, Tabela_carrier.Rows(0).Item("name").ToString.Trim)), wiersz_t("total_shipping")})
                        Catch ex As Exception
                            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CNie znalazłem formy dostawy! => " & Tabela_carrier.Rows(0).Item("name").ToString.Trim & " dla id_order = " & id_order)
                            ' An unmapped carrier blocks the save only when shipping was charged.
                            ' With total_shipping 0 the order still imports, without a delivery
                            ' line.
                            If wiersz_t("total_shipping") <> 0 Then czy_zapisac_sesje = False
                        End Try
                    Else
                        ' A missing carrier row is only logged; the order still imports, without a
                        ' delivery line.
                        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CNie znalazłem formy dostawy o id_carrier: " & wiersz_t("id_carrier") & " w tabeli ps_carrier dla id_order = " & id_order)
                    End If

                    ' pakowanie platnosci do tablicy "_platnosc"
                    Try
                        ' An unknown payment name gives -1. Reading platnosc_optima_FPL(-1) then
                        ' throws into the Catch below, which stops the save.
                        Dim indeks_platnosci As Integer = Array.IndexOf(platnosc_presta_nazwa, wiersz_t("payment").ToString.Trim)
                        ' The index is stored next to the form name so that Dodaj_PA can reach
                        ' platnosc_optima_kod_usl with it.
                        _platnosc.Add(New Object() {platnosc_optima_FPL(indeks_platnosci), indeks_platnosci})
                    Catch Blad_Platnosci As Exception
                        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CNie znalazłem formy płatności! => " & wiersz_t("payment").ToString.Trim & vbNewLine & vbNewLine & Blad_Platnosci.Message)
                        czy_zapisac_sesje = False
                    End Try

                    ' The id_order is turned into text by concatenation. The last argument is True
                    ' only for the shop whose id_shop equals the registry value "id_shop - wliczaj
                    ' transport". czy_zapisac_sesje is passed ByRef, so Dodaj_PA's verdict is
                    ' visible below.
                    Dodaj_PA(wiersz_t("id_order") & "", czy_generowac_wz_do_pa, Array_Pozycje, _dostawa, _platnosc, wiersz_t("total_discounts"), wiersz_t("total_products_wt"), wiersz_t("id_address_invoice"), Sklep, czy_zapisac_sesje, wiersz_t("id_shop") = _Id_Shop_Wliczaj_Transport)

                    If czy_zapisac_sesje = True Then
                        Try
                            ' The order is marked only after Save succeeds. If Save throws, the
                            ' order stays unmarked and is read again on the next run.
                            Sesja.Save()
                            If _bez_oznaczania_pobranych_dokumentow = False Then
                                Tabela_WykonajPolecenie_MySQL("update `ps_orders` set `W_Optimie`=1  WHERE `id_order` = " & wiersz_t("id_order"), Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                            End If
                        Catch Blad As Exception
                            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd importu paragonów (zapis sesji)!" & vbNewLine & vbNewLine & Blad.Message)
                        End Try
                    End If

                Next
            End If
        Next
        Form_Fiskal.TSL_Status.Text = "Status " & IIf(Form_Fiskal.TSB_C.Checked = True, " - czuwanie " & IIf(Form_Fiskal.TSB_F.Checked = True, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

    End Sub

    ''' <summary>
    ''' Neither value is changed in this module. With _Do_RO False, Dodaj_PA chooses between types
    ''' 302 and 305 by the NIP. ilosc_dni_do_ro moves DataWys forward by that many days on the 308
    ''' path.
    ''' </summary>
    Public _Do_RO As Boolean = False
    Public ilosc_dni_do_ro As Integer = 0
    ''' <summary>
    ''' A registry value of "TAK" puts every imported sale into the buffer (Bufor 1), and GenerujWZ
    ''' is then left unset.
    ''' </summary>
    Public _Do_Bufora As Boolean = (JK_Rejestry.Rejestr_Odczytaj("PA/FA do bufora", False).ToString.ToUpper = "TAK")

    ''' <summary>
    ''' When this is "TAK" and the shop matches _Id_Shop_Wliczaj_Transport, Dodaj_PA spreads
    ''' delivery and payment service prices over the lowest-VAT lines instead of adding a delivery
    ''' line.
    ''' </summary>
    Public _Koszt_Pobrania_Do_Ceny_Towarow As Boolean = (JK_Rejestry.Rejestr_Odczytaj("Doliczaj koszt pobrania do ceny towarów <Tak/Nie>", False).ToString.ToUpper = "TAK")
    ''' <summary>
    ''' Symbol of the document definition used for the numerator on the 308 path. Trimmed and
    ''' uppercased before it is placed into the DDf_Symbol filter.
    ''' </summary>
    Public _Symbol_Definicji_Dokumentu As String = JK_Rejestry.Rejestr_Odczytaj("Symbol definicji dokumentu <RO/ZI>", False).ToString.Trim.ToUpper
    ''' <summary>
    ''' Compared with each order's id_shop as text.
    ''' </summary>
    Public _Id_Shop_Wliczaj_Transport As String = JK_Rejestry.Rejestr_Odczytaj("id_shop - wliczaj transport", False)
    ''' <summary>
    ''' Assigned to Dokument.TypNB on every sale document that has an address row.
    ''' </summary>
    Public _Dokument_TypNB As Integer = 1

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal, and concatenating ""
    ''' turns Nothing into an empty string. For example, "O'Neil" becomes "O''Neil".
    ''' </summary>
    Private Function Tekst_SQL(ByVal _tekst As String) As String
        Return Replace(_tekst & "", "'", "''")
    End Function

    ''' <summary>
    ''' Builds one sale document in the current Dokumenty but does not save it; the caller saves
    ''' Sesja. It sets the type, counterparty, payment form, category, buffer state and lines.
    ''' Problems with the payment form, category or lines, or any unexpected exception, clear
    ''' _czy_zapisac_sesje. Lines are either spread with transport folded into the item prices, or
    ''' copied with a proportional cart discount plus separate delivery lines.
    ''' </summary>
    Private Sub Dodaj_PA(ByVal _Numer_Obcy_id_order As String, ByVal gen_WZ As Boolean, ByVal _pozycje As ArrayList, ByVal _dostawa As ArrayList, ByVal _platnosc As ArrayList, ByVal _kwota_rabatu As Double, ByVal _kwota_koszyka As Double, ByVal _klient_id As Integer, ByVal elem_Tablica_Sklepow As Object, ByRef _czy_zapisac_sesje As Boolean, ByVal _Doliczac_Transport As Boolean)
        ' -------------------------------------------------------------------------------------------------------
        My.Application.DoEvents()
        Dim Towar_Kod As String = ""
        Dim kategoria As CDNHeal.Kategoria
        Dim Dokument As CDNHlmn.IDokumentHaMag
        Dim elementy As CDNBase.ClientCollection
        Try
            If _pozycje.Count > 0 Then
                Dokument = Dokumenty.AddNew
                ' The shop's id_order is kept as the document's external number, tying the
                ' document to its order.
                Dokument.NumerObcy = _Numer_Obcy_id_order.ToString

                ' The address is read by id_address_invoice. Its values decide the document type
                ' and drive the counterparty lookup.
                Dim tablica_tmp As DataTable = Tabela_Select_MySQL("vat_number, company, lastname, firstname, phone, city, address1, postcode ", "ps_address", "id_address=" & _klient_id, "", elem_Tablica_Sklepow(0).ToString, elem_Tablica_Sklepow(1).ToString, elem_Tablica_Sklepow(2).ToString, elem_Tablica_Sklepow(3).ToString)

                ' Without an address row, the type, counterparty and payment form stay unset, and
                ' the method goes straight on to the category and lines.
                If tablica_tmp.Rows.Count > 0 Then
                    ' The 308 path takes its numbering from the definition named in
                    ' _Symbol_Definicji_Dokumentu. A missing definition is logged but does not
                    ' stop the save.
                    If _Do_RO = True Then
                        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("       " & _Symbol_Definicji_Dokumentu)
                        Dokument.Rodzaj = 308000
                        Dokument.TypDokumentu = 308

                        Dokument.DataDok = Now
                        ' For example, with ilosc_dni_do_ro set to 7, a document created today
                        ' gets a DataWys one week later.
                        Dokument.DataWys = Now.AddDays(ilosc_dni_do_ro)
                        Try
                            Dim definicja As CDNHeal.DefinicjaDokumentu = Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Symbol='" & _Symbol_Definicji_Dokumentu & "'")
                            Dim numerator As OP_KASBOLib.INumerator = Dokument.Numerator
                            numerator.DefinicjaDokumentu = definicja

                        Catch Blad As Exception
                            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd importu paragonu!" & vbNewLine & "Błąd odszukania DDf_Symbol='" & _Symbol_Definicji_Dokumentu & "'" & vbNewLine & vbNewLine & Blad.Message)
                        End Try

                    Else
                        ' A non-empty vat_number makes the document type 302 (Rodzaj 302000);
                        ' otherwise it becomes type 305 (Rodzaj 305000).
                        If JK_Null(tablica_tmp.Rows(0).Item("vat_number"), "") <> "" Then
                            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("       FS NIP => " & tablica_tmp.Rows(0).Item("vat_number"))
                            Dokument.Rodzaj = 302000
                            Dokument.TypDokumentu = 302
                        Else
                            Dokument.Rodzaj = 305000
                            Dokument.TypDokumentu = 305
                        End If
                    End If

                    ' ***************************************************************************************
                    ' ***************************************************************************************
                    Dim Podmiot_Firma_Nazwa As String = IIf(tablica_tmp.Rows(0).Item("company").ToString.Trim & "" <> "", tablica_tmp.Rows(0).Item("company") & "", tablica_tmp.Rows(0).Item("lastname") & " " & tablica_tmp.Rows(0).Item("firstname"))

                    ' Podmiot_Firma_Nazwa is the company name when one is given, otherwise
                    ' "lastname firstname"; for example, an empty company with lastname "A" and
                    ' firstname "B" gives "A B".
                    Try
                        ' The counterparty is found by the NIP with spaces and hyphens removed, so
                        ' "123-456 78 90" becomes "1234567890". Without a NIP it is found by the
                        ' first 50 characters of the name. Item throws when nothing matches, which
                        ' leads into the Catch that creates a new counterparty.
                        If JK_Null(tablica_tmp.Rows(0).Item("vat_number"), "").ToString.Trim <> "" Then
                            Podmiot = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip = '" & Tekst_SQL(Replace(Replace(JK_Null(tablica_tmp.Rows(0).Item("vat_number"), ""), " ", ""), "-", "")) & "' ")
                        Else
                            Podmiot = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nazwa1 = '" & Tekst_SQL(Mid(Podmiot_Firma_Nazwa, 1, 50).Trim) & "' ")
                        End If


                    Catch ex As Exception
                        ' dodanie nowego kontrahenta w osobnej sesji
                        ' <---------------------------------------------------------------------------->
                        ' <---------------------------------------------------------------------------->
                        Dim sesja_tmp As CDNBase.AdoSession
                        Dim Znalazl_podmiot As Boolean
                        Dim Podmiot_kod_zbudowany As String
                        ' The new counterparty is built and saved in its own session, so it is
                        ' stored even if this order's document is not saved later.
                        sesja_tmp = Login.CreateSession
                        Znalazl_podmiot = True
                        Podmiot_kod_zbudowany = ""
                        ' <---------------------------------------------------------------------------->
                        Try

                            Dim Kontrahenci As CDNHeal.Kontrahenci = sesja_tmp.CreateObject("CDN.Kontrahenci")

                            Podmiot = Kontrahenci.AddNew
                            Dim Nip As String
                            Nip = JK_Null(tablica_tmp.Rows(0).Item("vat_number"), "")
                            Nip = Replace(Replace(Nip, " ", ""), "-", "") & ""
                            ' The akronim is the cleaned NIP or, when there is none, "KNT_"
                            ' followed by the current date and time. The same value is used below
                            ' to read the record back.
                            Podmiot_kod_zbudowany = IIf(Nip.Trim <> "", Nip, "KNT_" & Format(Now, "yyyyMMddHHmmsss"))

                            Podmiot.Akronim = Podmiot_kod_zbudowany
                            Podmiot.Nip = Replace(Replace(JK_Null(tablica_tmp.Rows(0).Item("vat_number"), ""), " ", ""), "-", "")
                            ' The name is cut into 50-character pieces. A 120-character name fills
                            ' Nazwa1 with characters 1–50, Nazwa2 with 51–100 and Nazwa3 with
                            ' 101–120.
                            Podmiot.Nazwa1 = Mid(Podmiot_Firma_Nazwa, 1, 50).Trim
                            If Podmiot_Firma_Nazwa.Length > 50 Then Podmiot.Nazwa2 = Mid(Podmiot_Firma_Nazwa, 51, 50).Trim
                            If Podmiot_Firma_Nazwa.Length > 100 Then Podmiot.Nazwa3 = Mid(Podmiot_Firma_Nazwa, 101, 250).Trim

                            Podmiot.Telefon = JK_Null(tablica_tmp.Rows(0).Item("phone"), "")
                            ' Saved before the address is filled in, so an error in the address
                            ' step cannot undo the counterparty itself.
                            sesja_tmp.Save()

                            Try
                                Dim podmiot_adres As CDNHeal.Adres = Podmiot.Adres
                                podmiot_adres.Miasto = tablica_tmp.Rows(0).Item("city") & ""
                                podmiot_adres.Ulica = tablica_tmp.Rows(0).Item("address1") & ""
                                ' Hyphens are removed from the postcode; for example, "00-950"
                                ' becomes "00950".
                                podmiot_adres.KodPocztowy = Replace(tablica_tmp.Rows(0).Item("postcode") & "", "-", "")

                                sesja_tmp.Save()

                            Catch ex_adres As Exception
                                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta (miasto, ulica, kod pocztowy)!" & vbNewLine & vbNewLine & ex_adres.Message)
                                ' nie wywalamy procedury, a jedynie wpisujemy informację że nie udało się zapisać
                                ' adresu, gdyż adres może być dopisany ręcznie w OPT!
                            End Try
                        Catch ex_Kontrahent As Exception
                            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd dodawania kontrahenta (akronim, nazwa, nip, telefon)!" & vbNewLine & Podmiot_kod_zbudowany & vbNewLine & ex_Kontrahent.Message)
                            _czy_zapisac_sesje = False
                            Znalazl_podmiot = False
                        End Try
                        sesja_tmp = Nothing
                        ' If creation failed, the document gets the '!NIEOKREŚLONY!' counterparty.
                        ' Otherwise the new record is read back through Sesja by Knt_Kod equal to
                        ' the akronim built above, so the document receives an object from its own
                        ' session.
                        If Znalazl_podmiot = False Then
                            _czy_zapisac_sesje = True
                            Podmiot = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod = '!NIEOKREŚLONY!' ")
                        Else
                            Podmiot = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod = '" & Tekst_SQL(Podmiot_kod_zbudowany) & "' ")
                        End If
                        ' <---------------------------------------------------------------------------->
                        ' <---------------------------------------------------------------------------->
                    End Try

                    Dokument.Podmiot = Podmiot
                    Dokument.TypNB = _Dokument_TypNB

                    ' ************************************************************************
                    ' ************************************************************************
                    ' uzupełnienie płatności w PA
                    ' ************************************************************************
                    ' ************************************************************************
                    ' znajdowanie formy płatności w dokumencie
                    Dim Rodzaj_Platnosci As String = ""
                    ' The loop keeps the form name of the last entry; Importuj_PA adds at most one
                    ' entry.
                    If _platnosc.Count > 0 Then
                        For Each elem_platnosc In _platnosc
                            Rodzaj_Platnosci = elem_platnosc(0).ToString
                        Next
                    End If
                    If Rodzaj_Platnosci <> "" Then
                        Dim FormyPlatnosci As OP_KASBOLib.FormaPlatnosci = Nothing
                        Try
                            ' The payment form is looked up by FPl_Nazwa through the document's
                            ' own session. If none matches, the save is stopped.
                            FormyPlatnosci = Dokument.Session.CreateObject("CDN.FormyPlatnosci", "FPl_Nazwa='" & Rodzaj_Platnosci & "'")
                            Dokument.FormaPlatnosci = FormyPlatnosci
                        Catch Blad_Formy_Platnosci As Exception
                            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd! Nie znalazłem formy płatności : " & Rodzaj_Platnosci & vbNewLine & vbNewLine & Blad_Formy_Platnosci.Message)
                            _czy_zapisac_sesje = False
                        End Try
                    End If
                End If
                ' Uwagi records the source database name, taken from the fourth field of the shop
                ' entry.
                Dokument.Uwagi = "Baza sklepu: " & elem_Tablica_Sklepow(3).ToString

                kategoria = Nothing
                Try
                    Try
                        ' The category is searched first by Kat_KodOgolny, then by
                        ' Kat_KodSzczegol, both compared in uppercase. The save is stopped only
                        ' when both lookups fail.
                        kategoria = Sesja.CreateObject("CDN.Kategorie", " upper(Kat_KodOgolny) = 'SPRZEDAŻ TOWARU'")
                    Catch Blad_ogolny As Exception
                        kategoria = Sesja.CreateObject("CDN.Kategorie", " upper(Kat_KodSzczegol) = 'SPRZEDAŻ TOWARU'")
                    End Try
                    Dokument.Kategoria = kategoria

                Catch Blad_kategorii As Exception
                    JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd! Nie znalazłem kategorii : sprzedaż towaru" & vbNewLine & vbNewLine & Blad_kategorii.Message)
                    _czy_zapisac_sesje = False
                End Try


                ' ************************************************************************
                ' ************************************************************************
                ' ************************************************************************
                ' ************************************************************************
                ' sprawdzenie czy dokumenty maja być dopisane do bufora
                If _Do_Bufora = True Then
                    ' Buffered documents never get GenerujWZ; only documents written straight out
                    ' honour gen_WZ.
                    Dokument.Bufor = 1
                Else
                    Dokument.Bufor = 0
                    ' ************************************************************************
                    If gen_WZ = True Then
                        Dokument.GenerujWZ = 1
                    Else
                        Dokument.GenerujWZ = 0
                    End If
                End If
                Dokument.Finalny = 0
                elementy = Dokument.Elementy
                Dim element As CDNHlmn.ElementHaMag

                ' Taken only when the registry flag is on and this order's shop matches
                ' _Id_Shop_Wliczaj_Transport. Otherwise the lines are copied and delivery becomes
                ' a line of its own.
                If _Koszt_Pobrania_Do_Ceny_Towarow = True And _Doliczac_Transport = True Then

                    ' Aby Cena Paragonowa była doliczana do SPRZEDAŻ TOWARU

                    Dim Array_Pozycje_Stawki As New ArrayList
                    ' Kwota_transportu adds up configured product prices, not the order's
                    ' total_shipping.
                    Dim Kwota_transportu As Single = 0.0
                    Dim elem_array As Object
                    For Each elem_array In _dostawa
                        My.Application.DoEvents()
                        ' For each delivery entry, the price of the product with that code is read
                        ' from the price record whose number equals Twr_TwCNumer. A code with no
                        ' such price adds nothing.
                        Dim Tablica_TwC As DataTable = JK_Bibliotekax_3_5.Tabela_Select("TwC_Wartosc", "CDN.TwrCeny INNER JOIN CDN.Towary ON CDN.TwrCeny.TwC_TwrID = CDN.Towary.Twr_TwrId AND CDN.TwrCeny.TwC_TwCNumer = CDN.Towary.Twr_TwCNumer", "(CDN.Towary.Twr_Kod = '" & elem_array(0) & "')", "")
                        If Tablica_TwC.Rows.Count > 0 Then
                            Kwota_transportu = Kwota_transportu + Tablica_TwC.Rows(0).Item("TwC_Wartosc")
                        End If
                    Next

                    For Each elem_array In _platnosc
                        My.Application.DoEvents()
                        ' The payment's service code is taken from platnosc_optima_kod_usl using
                        ' the index saved in Importuj_PA, and its price joins the transport
                        ' amount.
                        Dim Tablica_TwC As DataTable = JK_Bibliotekax_3_5.Tabela_Select("TwC_Wartosc", "CDN.TwrCeny INNER JOIN CDN.Towary ON CDN.TwrCeny.TwC_TwrID = CDN.Towary.Twr_TwrId AND CDN.TwrCeny.TwC_TwCNumer = CDN.Towary.Twr_TwCNumer", "(CDN.Towary.Twr_Kod = '" & platnosc_optima_kod_usl(elem_array(1)) & "')", "")
                        If Tablica_TwC.Rows.Count > 0 Then
                            Kwota_transportu = Kwota_transportu + Tablica_TwC.Rows(0).Item("TwC_Wartosc")
                        End If
                    Next

                    ' szukanie najniższej stawki vat
                    Dim Stawka_vat As Decimal = 99
                    ' Stawka_vat starts at 99 so any real rate is lower. A position whose code is
                    ' not in cdn.towary is left out of Array_Pozycje_Stawki and is therefore not
                    ' added to the document in this branch.
                    For Each elem_array In _pozycje
                        My.Application.DoEvents()
                        Dim tablica_stawka As DataTable = JK_Bibliotekax_3_5.Tabela_Select("Twr_Stawka, Twr_Flaga", "cdn.towary", "twr_kod='" & Tekst_SQL(elem_array(0).ToString.Trim) & "'")
                        If tablica_stawka.Rows.Count > 0 Then
                            If tablica_stawka.Rows(0).Item("Twr_Stawka") < Stawka_vat Then Stawka_vat = tablica_stawka.Rows(0).Item("Twr_Stawka")
                            ' Each entry pairs the original position array with its VAT rate.
                            Array_Pozycje_Stawki.Add(New Object() {elem_array, tablica_stawka.Rows(0).Item("Twr_Stawka")})
                        End If
                    Next
                    Dim ilosc_pozycji_o_mniejszym_vat As Integer = 0
                    For Each elem_array In Array_Pozycje_Stawki
                        My.Application.DoEvents()
                        ' Counts units, not lines: two lowest-rate lines with quantities 2 and 1
                        ' give 3.
                        If Stawka_vat = elem_array(1) Then ilosc_pozycji_o_mniejszym_vat = ilosc_pozycji_o_mniejszym_vat + elem_array(0)(3)
                    Next

                    ' Per-unit share of the transport amount. JK_MAX keeps the divisor at 1 or
                    ' more when no units carry the lowest rate.
                    Dim Cena_Przed_zaokragen As Decimal = Math.Round((Kwota_transportu / JK_MAX(ilosc_pozycji_o_mniejszym_vat, 1)), 2)
                    ' Rounding remainder. For example, 10.00 spread over 3 units gives 3.33 per
                    ' unit and a remainder of 10.00 - 9.99 = 0.01.
                    Dim Cena_Po_zaokraglen As Decimal = Math.Round(Kwota_transportu - (Cena_Przed_zaokragen * ilosc_pozycji_o_mniejszym_vat), 2)

                    Dim numer_pozycji As Integer = 1

                    For Each elem_array In Array_Pozycje_Stawki
                        My.Application.DoEvents()
                        element = elementy.AddNew
                        Towar_Kod = elem_array(0)(0).ToString.Trim
                        element.TowarKod = elem_array(0)(0).ToString.Trim
                        Dim cena_elem_array As Decimal = elem_array(0)(1)
                        ' The cart discount is spread in proportion to the line price. A discount
                        ' of 10 on a cart of 100 with a line price of 40 gives 40 - 4.00 = 36.
                        If _kwota_rabatu <> 0 Then cena_elem_array = cena_elem_array - Math.Round(_kwota_rabatu * cena_elem_array / _kwota_koszyka, 2)
                        If elem_array(1) = Stawka_vat Then
                            ' Only the first lowest-rate line also takes the rounding remainder;
                            ' later lines get the per-unit share alone.
                            If numer_pozycji = 1 Then
                                element.Cena0 = cena_elem_array + Cena_Przed_zaokragen + Cena_Po_zaokraglen
                            Else
                                element.Cena0 = cena_elem_array + Cena_Przed_zaokragen
                            End If
                            numer_pozycji = numer_pozycji + 1
                        Else
                            element.Cena0 = cena_elem_array
                        End If
                        element.Rabat = elem_array(0)(2)
                        element.Ilosc = elem_array(0)(3)
                    Next


                Else
                    ' kod bez doliczania kosztu pobrania do ceny towarów
                    Dim elem_array As Object
                    ' Copy branch: lines priced at 0 are skipped.
                    For Each elem_array In _pozycje
                        If elem_array(1) <> 0 Then

                            element = elementy.AddNew
                            Towar_Kod = elem_array(0).ToString.Trim
                            element.TowarKod = elem_array(0).ToString.Trim

                            Dim cena_pozycji As Double = Math.Round(elem_array(1), 2)

                            ' The line's share of the cart value. A price of 40, quantity 2 and a
                            ' cart of 100 give 40*2*100/100/100 = 0.8.
                            Dim udzial_pozycji As Double = cena_pozycji * elem_array(3) * 100 / _kwota_koszyka / 100

                            ' Continuing that example, a cart discount of 10 gives this line a
                            ' discount of 8.
                            Dim kwota_rabatu_pozycji As Double = _kwota_rabatu * udzial_pozycji

                            ' The line discount is spread per unit: 8 over 2 units gives 4.00.
                            Dim rabat_na_sztuke As Double = Math.Round(kwota_rabatu_pozycji / elem_array(3), 2)

                            ' The unit price becomes 40 - 4.00 = 36. JK_MAX keeps it at 0.01 or
                            ' more, so a discount larger than the price never yields a zero or
                            ' negative price.
                            Dim cena_po_rabacie As Double = JK_MAX(Math.Round(cena_pozycji - rabat_na_sztuke, 2), 0.01)

                            element.Cena0 = cena_po_rabacie

                            element.Rabat = elem_array(2)
                            element.Ilosc = elem_array(3)
                        End If
                    Next


                    ' --------------------------------------
                    ' import dostawy do PA
                    If _dostawa.Count > 0 Then
                        ' Each charged delivery becomes a line of its own: the code is cut to 40
                        ' characters, the price is total_shipping and the quantity is 1.
                        For Each elem_array In _dostawa
                            If elem_array(1) <> 0 Then
                                element = elementy.AddNew
                                Towar_Kod = Mid(elem_array(0).ToString, 1, 40)
                                element.TowarKod = Towar_Kod
                                element.Cena0 = elem_array(1)
                                element.Rabat = 0
                                element.Ilosc = 1
                            End If
                        Next

                    End If
                    ' ---------------------------------------------------------------------------------
                    ' import płatności do dokumentu PA
                    If _platnosc.Count > 0 Then
                    End If

                End If

                ' A document with no lines is not saved, for example when every line was priced at
                ' 0.
                If elementy.Count = 0 Then
                    JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd! Brak poprawnych pozycji dokumentu!" & vbNewLine & "Sklep: " & elem_Tablica_Sklepow(3).ToString & " id koszyka: " & _Numer_Obcy_id_order)
                    _czy_zapisac_sesje = False
                End If
            Else
                ' An order with no lines is rejected before any document is created.
                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd! Nie znalazłem pozycji dokumentu!" & vbNewLine & "Sklep: " & elem_Tablica_Sklepow(3).ToString & " id koszyka: " & _Numer_Obcy_id_order)
                _czy_zapisac_sesje = False
            End If

        Catch Blad As Exception
            ' Any exception stops the save. Towar_Kod holds the last product code set, so the
            ' message points at the failing line.
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd importu paragonu!" & vbNewLine & "Sklep: " & elem_Tablica_Sklepow(3).ToString & " id koszyka: " & _Numer_Obcy_id_order & " - Towar : >>" & Towar_Kod & "<<" & vbNewLine & vbNewLine & Blad.Message)
            _czy_zapisac_sesje = False
        End Try

    End Sub

    ''' <summary>
    ''' Imports supplier deliveries as purchase documents. For each entry in Tablica_Sklepow_FZ it
    ''' reads the delivery rows and resolves each line's product code. It builds a document with
    ''' Dodaj_FZ in a fresh session, then saves and marks it only if every line resolved and
    ''' Dodaj_FZ succeeded.
    ''' </summary>
    Private Sub Importuj_FZ()
        Form_Fiskal.Refresh()
        Form_Fiskal.TSL_Status.Text = "Importowanie faktur zakupu..."
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)


        Dim czy_zapisac_sesje As Boolean = False

        For Each Sklep As Object In Tablica_Sklepow_FZ
            My.Application.DoEvents()
            ' -------------------------------------------------------------------------------------------------------
            Form_Fiskal.TSL_Status.Text = "Łączenie z bazą : " & Sklep(3).ToString
            Form_Fiskal.TS_Lewy.Refresh()
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
            My.Application.DoEvents()

            ' -------------------------------------------------------------------------------------------------------
            Dim Tablica As DataTable = Nothing
            ' With control disabled, every delivery is read again. Otherwise only rows whose
            ' W_Optimie is null or not 1 are read.
            If _bez_kontroli_pobranych_dokumentow = True Then
                Tablica = Tabela_Select_MySQL("* ", "delivery", "", "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
            Else
                Tablica = Tabela_Select_MySQL("* ", "delivery", " W_Optimie<>1 or W_Optimie is null ", "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
            End If
            Form_Fiskal.TSL_Status.Text = "Importowanie faktur zakupu z bazy " & Sklep(3).ToString
            Form_Fiskal.TS_Lewy.Refresh()
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

            ' -------------------------------------------------------------------------------------------------------
            Dim Ilosc_rekordow As Integer = Tablica.Rows.Count
            Dim Ilosc_importowac As Integer = 0

            If Ilosc_rekordow > 0 Then

                Dim wiersz_d As DataRow
                Dim wiersz_dp As DataRow

                Dim _Waluta_Sym_zrodla As String

                For Each wiersz_d In Tablica.Rows
                    My.Application.DoEvents()
                    ' -------------------------------------------------------------------------------------------------------
                    ' szukanie symbolu waluty zrodla
                    Dim Tablica_waluty As DataTable = Tabela_Select_MySQL("* ", "currency", " id= " & JK_Bibliotekax_3_5.JK_Null(wiersz_d.Item("currency_id"), 1), "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                    ' A null currency_id is treated as 1. When no currency row is found, the
                    ' symbol stays "PLN".
                    _Waluta_Sym_zrodla = "PLN"
                    If Tablica_waluty.Rows.Count > 0 Then _Waluta_Sym_zrodla = Tablica_waluty.Rows(0).Item("symbol")

                    czy_zapisac_sesje = True

                    ' A new session per delivery, as in Importuj_PA, so Save commits only this
                    ' delivery's document.
                    Sesja = Login.CreateSession
                    Dokumenty = Sesja.CreateObject("CDN.DokumentyHaMag")

                    Ilosc_importowac = Ilosc_importowac + 1

                    Form_Fiskal.TSL_Status.Text = "Importowanie FZ z bazy " & Sklep(3).ToString & " (" & Ilosc_importowac & " z " & Ilosc_rekordow & ")"
                    Form_Fiskal.TS_Lewy.Refresh()
                    JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
                    ' -------------------------------------------------------------------------------------------------------
                    ' szukanie kodu towarów
                    Dim Tablica_products As DataTable = Tabela_Select_MySQL("* ", "delivery_position", "delivery_id=" & wiersz_d("id"), "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)

                    Dim PozycjeDokumentu As New ArrayList

                    Dim Blad_Pozycji As Boolean = False
                    Dim Tablica_product As DataTable
                    Dim cena
                    Dim ilosc
                    Dim Id_dokumentu As Integer
                    For Each wiersz_dp In Tablica_products.Rows
                        My.Application.DoEvents()

                        cena = wiersz_dp.Item("price")
                        ilosc = wiersz_dp.Item("quantity")

                        ' The line's product_id is resolved to the shop's product code, which
                        ' later becomes the document line's TowarKod.
                        Tablica_product = Tabela_Select_MySQL("code", "product", "id=" & wiersz_dp.Item("product_id"), "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)

                        ' Every line of a delivery writes the same id. With no lines, Dodaj_FZ
                        ' rejects the empty list, so the id is not used.
                        Id_dokumentu = wiersz_d.Item("id")
                        If Tablica_product.Rows.Count > 0 Then
                            If Tablica_product.Rows(0).Item("code").ToString <> "" Then
                                PozycjeDokumentu.Add(New Object() {Tablica_product.Rows(0).Item("code"), cena, ilosc})
                            Else
                                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd towar nie posiada kodu!" & vbNewLine & vbNewLine & "pole id w tabeli product = " & wiersz_dp.Item("product_id"))
                                ' One unresolved line rejects the whole delivery. The remaining
                                ' lines are still checked, so every problem gets logged.
                                Blad_Pozycji = True
                            End If
                        Else
                            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd nie znalazłem towaru!" & vbNewLine & vbNewLine & "pole id w tabeli product = " & wiersz_dp.Item("product_id"))
                            Blad_Pozycji = True
                        End If
                    Next
                    ' ---------------------------------------------------------------------------------
                    ' ---------------------------------------------------------------------------------
                    If Blad_Pozycji = False Then
                        ' Oznacz_Pobrane_FZ runs only after Save succeeds, so a failed save leaves
                        ' the delivery to be read again on the next run.
                        If Dodaj_FZ(PozycjeDokumentu, _Waluta_Sym_zrodla, Id_dokumentu, czy_zapisac_sesje) = True Then
                            If czy_zapisac_sesje = True Then
                                Try
                                    Sesja.Save()
                                    Oznacz_Pobrane_FZ(wiersz_d.Item("id"), Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                                Catch Blad As Exception
                                    JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd importu faktury (zapis sesji)!" & vbNewLine & vbNewLine & Blad.Message)
                                End Try
                            End If
                        Else
                            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd importu faktury - problem z pozycjami dokumentu!")
                        End If
                    Else
                        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd importu faktury - problem z pozycjami dokumentu!")
                    End If
                Next

            End If
        Next

        Form_Fiskal.TSL_Status.Text = "Status " & IIf(Form_Fiskal.TSB_C.Checked = True, " - czuwanie " & IIf(Form_Fiskal.TSB_F.Checked = True, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
    End Sub

    ''' <summary>
    ''' Marks one delivery as imported in the shop database, unless marking is disabled.
    ''' </summary>
    Private Sub Oznacz_Pobrane_FZ(ByVal _id As Integer, ByVal _serwer As String, ByVal _uzytkownik As String, ByVal _haslo As String, ByVal _baza As String)
        If _bez_oznaczania_pobranych_dokumentow = False Then
            Tabela_WykonajPolecenie_MySQL("update `delivery` set `W_Optimie`=1  WHERE `id` = " & _id, _serwer, _uzytkownik, _haslo, _baza)
        End If
    End Sub

    ''' <summary>
    ''' Builds one purchase document in the current Dokumenty but does not save it. It sets the
    ''' counterparty '!NIEOKREŚLONY!', the source currency, type 301 (Rodzaj 301000), Bufor 1, a
    ''' category, and one line per position {code, price, quantity}. It returns False and clears
    ''' _czy_zapisac_sesje on an empty list, a missing category or any exception.
    ''' </summary>
    Private Function Dodaj_FZ(ByVal _pozycje As ArrayList, ByVal _waluta As String, ByVal __pom_id_delivery As Integer, ByRef _czy_zapisac_sesje As Boolean) As Boolean
        ' -------------------------------------------------------------------------------------------------------
        Dim Ok As Boolean = True
        Dim Towar_Kod As String = ""
        Try
            Dim kategoria As CDNHeal.Kategoria
            Dim Dokument As CDNHlmn.IDokumentHaMag
            Dim elementy As CDNBase.ClientCollection

            If _pozycje.Count > 0 Then

                Dokument = Dokumenty.AddNew
                ' -------------------------------------------------------------------
                ' -------------------------------------------------------------------
                Podmiot = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod = '!NIEOKREŚLONY!' ")
                ' If the '!NIEOKREŚLONY!' counterparty does not exist, Item throws and the outer
                ' Catch rejects the document.
                Dokument.Podmiot = Podmiot

                Dokument.WalutaSymbol = _waluta
                Dokument.DataDok = Now
                Dokument.DataWys = Now

                ' The exchange-rate date is set only for a non-empty currency other than PLN.
                If _waluta.Trim <> "PLN" And _waluta.Trim <> "" Then Dokument.DataKur = Now

                Dokument.Rodzaj = 301000
                Dokument.TypDokumentu = 301
                Dokument.Bufor = 1

                kategoria = Nothing
                Try
                    Try
                        kategoria = Sesja.CreateObject("CDN.Kategorie", " UPPER(Kat_KodOgolny) = 'ZAKUP TOWARU'")
                    Catch ex As Exception
                        kategoria = Sesja.CreateObject("CDN.Kategorie", " UPPER(Kat_KodSzczegol) = 'ZAKUP TOWARU'")
                    End Try
                Catch ex As Exception
                    JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd! Nie znalazłem kategorii : zakup towaru" & vbNewLine & vbNewLine & ex.Message)
                    _czy_zapisac_sesje = False
                    Ok = False
                End Try
                ' A missing category has already set Ok to False, so Importuj_FZ will not save the
                ' document, even though the rest of it is still built.
                If Not IsNothing(kategoria) Then Dokument.Kategoria = kategoria

                ' dodawanie pozycji dokumentu
                elementy = Dokument.Elementy

                Dim element As CDNHlmn.ElementHaMag
                For Each pozycja In _pozycje
                    My.Application.DoEvents()
                    element = elementy.AddNew
                    Towar_Kod = pozycja(0).ToString

                    element.TowarKod = pozycja(0).ToString
                    ' Price goes to CenaWWD and quantity to IloscJM, unlike the sale lines, which
                    ' use Cena0 and Ilosc.
                    element.CenaWWD = pozycja(1)
                    element.IloscJM = pozycja(2)
                Next
                ' For example, delivery 17 gives "Id_delivery = 17".
                Dokument.NumerObcy = "Id_delivery = " & __pom_id_delivery
            Else
                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd! Brak pozycji dokumentu")
                _czy_zapisac_sesje = False
                Ok = False
            End If

        Catch Blad As Exception
            Ok = False
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd importu FZ!" & vbNewLine & "Towar : " & Towar_Kod & vbNewLine & vbNewLine & Blad.Message)
            _czy_zapisac_sesje = False
        End Try
        Return Ok

    End Function

    ''' <summary>
    ''' Main cycle. If any of the FZ import, PA import or fiscalisation buttons is checked, it logs
    ''' in and runs deliveries, then orders, then fiscalisation, and then logs out. Stock sending
    ''' and zeroing run after that without the login, reading the SQL database directly. Both write
    ''' to the "Stany Magazynowe" target and to the Sklep01 shop.
    ''' </summary>
    Public Sub Generuj_Dokumenty()
        If Form_Fiskal.TSB_I_FZ.Checked = True Or Form_Fiskal.TSB_I_PA.Checked = True Or Form_Fiskal.TSB_F.Checked = True Then
            Try

                ' If login fails nothing is imported, but Wylogowanie still runs afterwards.
                Dim Zalogowany As Boolean = LogowanieAutomatyczne()

                If Zalogowany = True Then

                    ' import FZ
                    If Form_Fiskal.TSB_I_FZ.Checked = True Then
                        Tablica_Sklepow_FZ.Clear()
                        ' Only one FZ shop is read. An entry needs exactly four ";"-separated
                        ' fields, such as "host;user;pass;db", and a database field still set to
                        ' the placeholder "nazwa bazy danych" counts as unset.
                        Dim Sklep_tmp = (JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sklep_FZ" & Format(1, "00"), False)).ToString
                        Dim Sklep() As String = Sklep_tmp.Split(";")
                        If Sklep.Length = 4 Then
                            If Sklep(3) <> "nazwa bazy danych" Then Tablica_Sklepow_FZ.Add(Sklep)
                        End If
                        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("wczytano " & Tablica_Sklepow_FZ.Count & " sklepów do FZ")
                        Importuj_FZ()
                    End If
                    ' import PA
                    If Form_Fiskal.TSB_I_PA.Checked = True Then
                        Tablica_Sklepow.Clear()
                        ' Two PA shops, Sklep01 and Sklep02, follow the same four-field rule.
                        For i As Integer = 1 To 2
                            Dim Sklep_tmp = (JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sklep" & Format(i, "00"), False)).ToString
                            Dim Sklep() As String = Sklep_tmp.Split(";")
                            If Sklep.Length = 4 Then
                                If Sklep(3) <> "nazwa bazy danych" Then Tablica_Sklepow.Add(Sklep)
                            End If
                        Next
                        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("wczytano " & Tablica_Sklepow.Count & " sklepów do PA")
                        Importuj_PA()
                    End If
                    ' fiskalizacja
                    If Form_Fiskal.TSB_F.Checked = True Then
                        Ufiskalnij()
                    End If
                End If


            Catch Blad As Exception
                ' When an inner exception is present, its message is logged instead of the outer
                ' one.
                GenerujDokumenty_BLAD = True
                If Not IsNothing(Blad.InnerException) Then
                    JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd: " & Blad.InnerException.Message)
                Else
                    JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("#CBłąd: " & Blad.Message)
                End If
            End Try

            Wylogowanie()
        End If

        ' ----------------------------------------------------------------------------------------------------------------------------
        ' wysyłanie stanów
        ' ----------------------------------------------------------------------------------------------------------------------------
        If Form_Fiskal.TSB_S.Checked = True Then
            ' Cleared once, before any warehouse is processed. For a code present in several
            ' warehouses, Wysylaj_Stany2 therefore writes the first warehouse's amount and adds
            ' the others to it.
            Stany_Wyslane.Clear()
            Dim Magazyny_tekst As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Magazyny firma 1", False).ToString.ToUpper
            ' Warehouse symbols are ";"-separated and uppercased. A symbol not found in
            ' cdn.magazyny, such as an empty one left by a trailing ";", is skipped.
            Dim Magazyny_array() As String = Magazyny_tekst.Split(";")
            For Each _magazyn As String In Magazyny_array
                Dim Tablica As DataTable
                Tablica = JK_Bibliotekax_3_5.Tabela_Select("Mag_MagId", "cdn.magazyny", "Mag_Symbol='" & _magazyn.Trim & "'")
                If Tablica.Rows.Count > 0 Then
                    ' Each warehouse is sent to both targets: per-warehouse rows in
                    ' stany_magazynowe and the shop's product quantities.
                    Wysylaj_Stany(Tablica.Rows(0).Item("Mag_MagId"), False, _magazyn.Trim)
                    Wysylaj_Stany2(Tablica.Rows(0).Item("Mag_MagId"), False, _magazyn.Trim)
                End If
            Next

            ' Warehouses of the second company are processed only when this registry value is
            ' exactly "2". Their queries pass True as the extra Tabela_Select argument, the same
            ' flag that is forwarded as czy_konfiguracja.
            If JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Wysyłaj stany z 1 lub 2 firm", False).ToString.Trim = "2" Then
                Dim Magazyny_tekst_K As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Magazyny firma 2", False).ToString.ToUpper
                Dim Magazyny_array_K() As String = Magazyny_tekst_K.Split(";")
                For Each _magazyn As String In Magazyny_array_K
                    Dim Tablica As DataTable
                    Tablica = JK_Bibliotekax_3_5.Tabela_Select("Mag_MagId", "cdn.magazyny", "Mag_Symbol='" & _magazyn.Trim & "'", "", True)
                    If Tablica.Rows.Count > 0 Then
                        Wysylaj_Stany(Tablica.Rows(0).Item("Mag_MagId"), True, _magazyn.Trim)
                        Wysylaj_Stany2(Tablica.Rows(0).Item("Mag_MagId"), True, _magazyn.Trim)
                    End If
                Next
            End If
        End If
        ' --------------------------------------------------------------------
        ' zerowanie stanow
        ' --------------------------------------------------------------------
        If Form_Fiskal.TSB_S_zeruj.Checked = True Then
            ' Zeroing uses the same warehouse lists and order as sending, but does not touch
            ' Stany_Wyslane.
            Dim Magazyny_tekst As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Magazyny firma 1", False).ToString.ToUpper
            Dim Magazyny_array() As String = Magazyny_tekst.Split(";")
            For Each _magazyn As String In Magazyny_array
                Dim Tablica As DataTable
                Tablica = JK_Bibliotekax_3_5.Tabela_Select("Mag_MagId", "cdn.magazyny", "Mag_Symbol='" & _magazyn.Trim & "'")
                If Tablica.Rows.Count > 0 Then
                    Wysylaj_Stany_Zeruj(Tablica.Rows(0).Item("Mag_MagId"), False, _magazyn.Trim)
                    Wysylaj_Stany_Zeruj2(Tablica.Rows(0).Item("Mag_MagId"), False, _magazyn.Trim)
                End If
            Next

            If JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Wysyłaj stany z 1 lub 2 firm", False).ToString.Trim = "2" Then
                Dim Magazyny_tekst_K As String = JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Magazyny firma 2", False).ToString.ToUpper
                Dim Magazyny_array_K() As String = Magazyny_tekst_K.Split(";")
                For Each _magazyn As String In Magazyny_array_K
                    Dim Tablica As DataTable
                    Tablica = JK_Bibliotekax_3_5.Tabela_Select("Mag_MagId", "cdn.magazyny", "Mag_Symbol='" & _magazyn.Trim & "'", "", True)
                    If Tablica.Rows.Count > 0 Then
                        Wysylaj_Stany_Zeruj(Tablica.Rows(0).Item("Mag_MagId"), True, _magazyn.Trim)
                        Wysylaj_Stany_Zeruj2(Tablica.Rows(0).Item("Mag_MagId"), True, _magazyn.Trim)
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' For this warehouse's products that either have zero availability today or carry the
    ''' configured attribute with a value other than TAK, sets stmag_ilosc to 0 in stany_magazynowe.
    ''' Rows that do not exist are not inserted.
    ''' </summary>
    Private Sub Wysylaj_Stany_Zeruj(ByVal _Magazyn_id As Integer, ByVal czy_konfiguracja As Boolean, ByVal _magazyn As String)
        Tablica_Stanow.Clear()
        Dim Sklep_tmp = (JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Stany Magazynowe", False)).ToString
        Dim Sklep_dane() As String = Sklep_tmp.Split(";")
        If Sklep_dane.Length = 4 Then
            If Sklep_dane(3) <> "nazwa bazy danych" Then Tablica_Stanow.Add(Sklep_dane)
        End If
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("wczytano " & Tablica_Stanow.Count & " baz stanów magazynoweych")


        Form_Fiskal.Refresh()
        Form_Fiskal.TSL_Status.Text = "Zerowanie stanów magazynowych..."
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

        For Each Sklep As Object In Tablica_Stanow
            My.Application.DoEvents()
            Form_Fiskal.TSL_Status.Text = "Łączenie z bazą : " & Sklep(3).ToString
            Form_Fiskal.TS_Lewy.Refresh()
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
            My.Application.DoEvents()
            ' ***************************************************************************************
            Dim Tablica As DataTable = JK_Bibliotekax_3_5.Tabela_Select("CDN.Towary.Twr_Kod", "CDN.DefAtrybuty INNER JOIN CDN.TwrAtrybuty ON CDN.DefAtrybuty.DeA_DeAId = CDN.TwrAtrybuty.TwA_DeAId RIGHT OUTER JOIN CDN.Towary ON CDN.TwrAtrybuty.TwA_TwrId = CDN.Towary.Twr_TwrId", "(ISNULL ((SELECT ISNULL(TwI_Dostepne, 0) AS TwI_Dostepne FROM dbo.JK_Dostepne_MAG_TWR('" & Format(Now, "yyyy-MM-dd") & "', " & _Magazyn_id & ", CDN.Towary.Twr_TwrId) AS JK_Dostepne_MAG_TWR_1), 0) = 0) OR (UPPER(ISNULL(CDN.TwrAtrybuty.TwA_WartoscTxt, N'')) <> N'TAK') AND (CDN.DefAtrybuty.DeA_Kod = '" & JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Atrybut z wartością TAK oznaczający że należy wysyłać stan magazynowy", False).ToString.ToUpper.Trim & "')", "CDN.Towary.Twr_Kod ", czy_konfiguracja)
            ' ***************************************************************************************
            Dim Tablica_db As DataTable = Nothing
            ' By operator precedence, the filter above reads "zero availability OR (attribute
            ' value not TAK AND attribute code equals the configured one)".
            Dim wiersz_t As DataRow
            For Each wiersz_t In Tablica.Rows
                Tablica_db = Tabela_Select_MySQL("* ", "stany_magazynowe", "stmag_magazyn='" & _magazyn & "' and stmag_kodtowaru='" & wiersz_t("Twr_Kod") & "'", "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                If Tablica_db.Rows.Count > 0 Then
                    ' zerowanie ilosci
                    Form_Fiskal.TSL_Status.Text = "#PZerowanie stanów magazynowych (" & wiersz_t("Twr_Kod") & ") w bazie " & Sklep(3).ToString
                    ' The timestamp is refreshed together with the zero quantity.
                    Tabela_WykonajPolecenie_MySQL("update `stany_magazynowe` set `stmag_ilosc`=" & 0 & " , stmag_data='" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "'  WHERE `stmag_magazyn`='" & _magazyn & "' and `stmag_kodtowaru` = '" & wiersz_t("Twr_Kod") & "'", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                Else
                    Form_Fiskal.TSL_Status.Text = "(Zerowanie stanów) - Sprawdzam towar " & wiersz_t("Twr_Kod") & " w bazie " & Sklep(3).ToString
                End If
                Form_Fiskal.TS_Lewy.Refresh()
                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
                My.Application.DoEvents()

            Next

        Next

        Form_Fiskal.TSL_Status.Text = "Status " & IIf(Form_Fiskal.TSB_C.Checked = True, " - czuwanie " & IIf(Form_Fiskal.TSB_F.Checked = True, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

    End Sub

    ''' <summary>
    ''' In the Sklep01 shop, zeroes quantities in the product attribute and stock tables for
    ''' products that match the same filter. There is one extra condition:
    ''' dbo.JK_Dostepne_not_MAG_TWR must return no row with TwI_Dostepne above 0 for the same date,
    ''' warehouse and product.
    ''' </summary>
    Private Sub Wysylaj_Stany_Zeruj2(ByVal _Magazyn_id As Integer, ByVal czy_konfiguracja As Boolean, ByVal _magazyn As String)
        Tablica_Stanow.Clear()
        Dim Sklep_tmp = (JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sklep01", False)).ToString
        Dim Sklep_dane() As String = Sklep_tmp.Split(";")
        If Sklep_dane.Length = 4 Then
            If Sklep_dane(3) <> "nazwa bazy danych" Then Tablica_Stanow.Add(Sklep_dane)
        End If
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("wczytano " & Tablica_Stanow.Count & " baz stanów magazynoweych")


        Form_Fiskal.Refresh()
        Form_Fiskal.TSL_Status.Text = "Zerowanie stanów magazynowych..."
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

        For Each Sklep As Object In Tablica_Stanow
            My.Application.DoEvents()
            Form_Fiskal.TSL_Status.Text = "Łączenie z bazą : " & Sklep(3).ToString
            Form_Fiskal.TS_Lewy.Refresh()
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
            My.Application.DoEvents()
            ' ***************************************************************************************
            Dim Tablica As DataTable = JK_Bibliotekax_3_5.Tabela_Select("CDN.Towary.Twr_Kod", "CDN.DefAtrybuty INNER JOIN CDN.TwrAtrybuty ON CDN.DefAtrybuty.DeA_DeAId = CDN.TwrAtrybuty.TwA_DeAId RIGHT OUTER JOIN CDN.Towary ON CDN.TwrAtrybuty.TwA_TwrId = CDN.Towary.Twr_TwrId", "(ISNULL ((SELECT ISNULL(TwI_Dostepne, 0) AS TwI_Dostepne FROM dbo.JK_Dostepne_MAG_TWR('" & Format(Now, "yyyy-MM-dd") & "', " & _Magazyn_id & ", CDN.Towary.Twr_TwrId) AS JK_Dostepne_MAG_TWR_1), 0) = 0) AND NOT EXISTS (SELECT * FROM dbo.JK_Dostepne_not_MAG_TWR('" & Format(Now, "yyyy-MM-dd") & "', " & _Magazyn_id & ", CDN.Towary.Twr_TwrId) WHERE TwI_Dostepne > 0) OR (UPPER(ISNULL(CDN.TwrAtrybuty.TwA_WartoscTxt, N'')) <> N'TAK') AND (CDN.DefAtrybuty.DeA_Kod = '" & JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Atrybut z wartością TAK oznaczający że należy wysyłać stan magazynowy", False).ToString.ToUpper.Trim & "')", "CDN.Towary.Twr_Kod ", czy_konfiguracja)
            ' ***************************************************************************************
            Dim Tablica_db As DataTable = Nothing
            ' By operator precedence, the filter above reads "(zero here AND no positive row from
            ' the second function) OR (attribute value not TAK AND configured attribute code)".
            Dim wiersz_t As DataRow
            For Each wiersz_t In Tablica.Rows
                Tablica_db = Tabela_Select_MySQL(" reference ", "ps_product_attribute", "reference='" & wiersz_t("Twr_Kod") & "'", "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                If Tablica_db.Rows.Count > 0 Then
                    ' zerowanie ilosci
                    Form_Fiskal.TSL_Status.Text = "#PZerowanie stanów magazynowych (" & wiersz_t("Twr_Kod") & ") w bazie " & Sklep(3).ToString
                    Tabela_WykonajPolecenie_MySQL("update `ps_product_attribute` set `quantity`=" & 0 & " WHERE  `reference` = '" & wiersz_t("Twr_Kod") & "'", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                    ' The stock row is reached through the first attribute row with this
                    ' reference, because of LIMIT 1.
                    Tabela_WykonajPolecenie_MySQL("UPDATE `ps_stock_available` SET `quantity`=" & 0 & " WHERE `ps_stock_available`.`id_product_attribute` = (SELECT `ps_product_attribute`.`id_product_attribute` FROM `ps_product_attribute` WHERE `reference` = '" & wiersz_t("Twr_Kod") & "' LIMIT 1)", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                Else
                    Form_Fiskal.TSL_Status.Text = "(Zerowanie stanów) - Sprawdzam towar " & wiersz_t("Twr_Kod") & " w bazie " & Sklep(3).ToString
                End If
                Form_Fiskal.TS_Lewy.Refresh()
                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
                My.Application.DoEvents()

            Next

        Next

        Form_Fiskal.TSL_Status.Text = "Status " & IIf(Form_Fiskal.TSB_C.Checked = True, " - czuwanie " & IIf(Form_Fiskal.TSB_F.Checked = True, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

    End Sub


    ''' <summary>
    ''' Writes each product's availability for this warehouse into stany_magazynowe. It reads
    ''' today's available quantity for products carrying the configured attribute with value TAK.
    ''' Each product's row for this warehouse and code is updated if it exists, or inserted
    ''' otherwise.
    ''' </summary>
    Private Sub Wysylaj_Stany(ByVal _Magazyn_id As Integer, ByVal czy_konfiguracja As Boolean, ByVal _magazyn As String)
        Tablica_Stanow.Clear()
        Dim Sklep_tmp = (JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Stany Magazynowe", False)).ToString
        Dim Sklep_dane() As String = Sklep_tmp.Split(";")
        If Sklep_dane.Length = 4 Then
            If Sklep_dane(3) <> "nazwa bazy danych" Then Tablica_Stanow.Add(Sklep_dane)
        End If
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("wczytano " & Tablica_Stanow.Count & " baz stanów magazynoweych")


        Form_Fiskal.Refresh()
        Form_Fiskal.TSL_Status.Text = "Wysyłanie stanów magazynowych..."
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

        For Each Sklep As Object In Tablica_Stanow
            My.Application.DoEvents()
            Form_Fiskal.TSL_Status.Text = "Łączenie z bazą : " & Sklep(3).ToString
            Form_Fiskal.TS_Lewy.Refresh()
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
            My.Application.DoEvents()
            ' ***************************************************************************************
            Dim Tablica As DataTable = JK_Bibliotekax_3_5.Tabela_Select(" Twr_Kod, Twr_TwrID, Twr_JM , isnull(( select ISNULL(TwI_Dostepne, 0) AS TwI_Dostepne from dbo.JK_Dostepne_MAG_twr('" & Format(Now, "yyyy-MM-dd") & "', " & _Magazyn_id & ", twr_twrid ) ),0) as TwI_Dostepne", "CDN.DefAtrybuty INNER JOIN CDN.TwrAtrybuty ON CDN.DefAtrybuty.DeA_DeAId = CDN.TwrAtrybuty.TwA_DeAId RIGHT OUTER JOIN CDN.Towary ON CDN.TwrAtrybuty.TwA_TwrId = CDN.Towary.Twr_TwrId", " (UPPER(ISNULL(CDN.TwrAtrybuty.TwA_WartoscTxt, N'')) = N'TAK') AND (CDN.DefAtrybuty.DeA_Kod = '" & JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Atrybut z wartością TAK oznaczający że należy wysyłać stan magazynowy", False).ToString.ToUpper.Trim & "')", "CDN.Towary.Twr_Kod ", czy_konfiguracja)
            ' ***************************************************************************************
            Dim Tablica_db As DataTable = Nothing
            Dim wiersz_t As DataRow
            For Each wiersz_t In Tablica.Rows
                Tablica_db = Tabela_Select_MySQL("* ", "stany_magazynowe", "stmag_magazyn='" & _magazyn & "' and stmag_kodtowaru='" & wiersz_t("Twr_Kod") & "'", "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                If Tablica_db.Rows.Count > 0 Then
                    ' aktualizacja ilosci
                    Form_Fiskal.TSL_Status.Text = "Aktualizacja stanów magazynowych (" & wiersz_t("Twr_Kod") & ") w bazie " & Sklep(3).ToString
                    ' The decimal comma is replaced by a dot for the SQL literal; for example,
                    ' "12,5" becomes "12.5".
                    Tabela_WykonajPolecenie_MySQL("update `stany_magazynowe` set `stmag_ilosc`=" & wiersz_t("TwI_Dostepne").ToString.Replace(",", ".") & " , stmag_data='" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "'  WHERE `stmag_magazyn`='" & _magazyn & "' and `stmag_kodtowaru` = '" & wiersz_t("Twr_Kod") & "'", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                Else
                    ' dodanie nowego stanu
                    Form_Fiskal.TSL_Status.Text = "Dopisanie nowego stanu magazynowego (" & wiersz_t("Twr_Kod") & ") w bazie " & Sklep(3).ToString
                    ' A new row stores the code, the unit of measure, the quantity, the current
                    ' timestamp and the warehouse symbol.
                    Tabela_WykonajPolecenie_MySQL("INSERT INTO `stany_magazynowe` (stmag_kodtowaru,stmag_jm,stmag_ilosc,stmag_data,stmag_magazyn) VALUES ('" & wiersz_t("Twr_Kod") & "','" & wiersz_t("Twr_JM") & "'," & wiersz_t("TwI_Dostepne").ToString.Replace(",", ".") & ",'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "','" & _magazyn & "')", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                End If
                Form_Fiskal.TS_Lewy.Refresh()
                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
                My.Application.DoEvents()

            Next

        Next

        Form_Fiskal.TSL_Status.Text = "Status " & IIf(Form_Fiskal.TSB_C.Checked = True, " - czuwanie " & IIf(Form_Fiskal.TSB_F.Checked = True, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

    End Sub


    ''' <summary>
    ''' Pushes the same availability into the Sklep01 shop, updating both ps_product_attribute and
    ''' ps_stock_available by reference. Codes with no attribute row are skipped, not inserted.
    ''' Within one run, quantities from several warehouses are summed through Stany_Wyslane.
    ''' </summary>
    Private Sub Wysylaj_Stany2(ByVal _Magazyn_id As Integer, ByVal czy_konfiguracja As Boolean, ByVal _magazyn As String)
        Tablica_Stanow.Clear()
        Dim Sklep_tmp = (JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Sklep01", False)).ToString
        Dim Sklep_dane() As String = Sklep_tmp.Split(";")
        If Sklep_dane.Length = 4 Then
            If Sklep_dane(3) <> "nazwa bazy danych" Then Tablica_Stanow.Add(Sklep_dane)
        End If
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis("wczytano " & Tablica_Stanow.Count & " baz stanów magazynoweych")


        Form_Fiskal.Refresh()
        Form_Fiskal.TSL_Status.Text = "Wysyłanie stanów magazynowych..."
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

        For Each Sklep As Object In Tablica_Stanow
            My.Application.DoEvents()
            Form_Fiskal.TSL_Status.Text = "Łączenie z bazą : " & Sklep(3).ToString
            Form_Fiskal.TS_Lewy.Refresh()
            JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
            My.Application.DoEvents()
            ' ***************************************************************************************
            Dim Tablica As DataTable = JK_Bibliotekax_3_5.Tabela_Select(" Twr_Kod, Twr_TwrID, Twr_JM , isnull(( select ISNULL(TwI_Dostepne, 0) AS TwI_Dostepne from dbo.JK_Dostepne_MAG_twr('" & Format(Now, "yyyy-MM-dd") & "', " & _Magazyn_id & ", twr_twrid ) ),0) as TwI_Dostepne", "CDN.DefAtrybuty INNER JOIN CDN.TwrAtrybuty ON CDN.DefAtrybuty.DeA_DeAId = CDN.TwrAtrybuty.TwA_DeAId RIGHT OUTER JOIN CDN.Towary ON CDN.TwrAtrybuty.TwA_TwrId = CDN.Towary.Twr_TwrId", " (UPPER(ISNULL(CDN.TwrAtrybuty.TwA_WartoscTxt, N'')) = N'TAK') AND (CDN.DefAtrybuty.DeA_Kod = '" & JK_Bibliotekax_3_5.JK_Rejestry.Rejestr_Odczytaj("Atrybut z wartością TAK oznaczający że należy wysyłać stan magazynowy", False).ToString.ToUpper.Trim & "')", "CDN.Towary.Twr_Kod ", czy_konfiguracja)
            ' ***************************************************************************************
            Dim Tablica_db As DataTable = Nothing
            Dim wiersz_t As DataRow
            For Each wiersz_t In Tablica.Rows
                Tablica_db = Tabela_Select_MySQL(" reference ", "ps_product_attribute", "reference ='" & wiersz_t("Twr_Kod") & "'", "", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                If Tablica_db.Rows.Count > 0 Then
                    ' aktualizacja ilosci; kolejny magazyn dolicza swój stan
                    Dim Dolicz As String = IIf(Stany_Wyslane.Add(wiersz_t("Twr_Kod").ToString), "", "`quantity`+")
                    ' Dolicz comes from HashSet.Add, which returns True the first time a code is
                    ' seen, giving a plain assignment. After that it returns False, and the
                    ' statement adds to the stored value. For example, 3 in the first warehouse
                    ' and 2 in the second give "quantity=3" and then "quantity=`quantity`+2",
                    ' which totals 5.
                    Form_Fiskal.TSL_Status.Text = "Aktualizacja stanów magazynowych (" & wiersz_t("Twr_Kod") & ") w bazie " & Sklep(3).ToString
                    Tabela_WykonajPolecenie_MySQL("update `ps_product_attribute` set `quantity`=" & Dolicz & wiersz_t("TwI_Dostepne").ToString.Replace(",", ".") & "  WHERE  `reference` = '" & wiersz_t("Twr_Kod") & "'", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                    ' Uses the same Dolicz prefix as the attribute update. The stock row is
                    ' reached through the first attribute row with this reference.
                    Tabela_WykonajPolecenie_MySQL("UPDATE `ps_stock_available` SET `quantity`=" & Dolicz & wiersz_t("TwI_Dostepne").ToString.Replace(",", ".") & " WHERE `ps_stock_available`.`id_product_attribute` = (SELECT `ps_product_attribute`.`id_product_attribute` FROM `ps_product_attribute` WHERE `reference` = '" & wiersz_t("Twr_Kod") & "' LIMIT 1)", Sklep(0).ToString, Sklep(1).ToString, Sklep(2).ToString, Sklep(3).ToString)
                End If
                Form_Fiskal.TS_Lewy.Refresh()
                JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)
                My.Application.DoEvents()

            Next

        Next

        Form_Fiskal.TSL_Status.Text = "Status " & IIf(Form_Fiskal.TSB_C.Checked = True, " - czuwanie " & IIf(Form_Fiskal.TSB_F.Checked = True, "z fiskalizacją ", "bez fiskalizacji "), " - czuwanie wstrzymane")
        Form_Fiskal.TS_Lewy.Refresh()
        JK_Bibliotekax_3_5.Form_Status_Dodaj_Opis(Form_Fiskal.TSL_Status.Text)

    End Sub

End Module
