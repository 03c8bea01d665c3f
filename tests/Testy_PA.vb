Imports System.IO

Public Class Testy_PA
    ''' <summary>
    ''' Seeds T1, T2 and the delivery item D9 at 23% VAT and T5 and T6 at 8%, one carrier, a private
    ''' address without NIP (1) and a company address with NIP (2).
    ''' </summary>
    Public Sub New()
        Wyczysc()
        Optima("INSERT INTO cdn.Towary (Twr_Kod, Twr_Stawka) VALUES ('T1', 23), ('T2', 23), ('T5', 8), ('T6', 8), ('D9', 23)")
        Sklep_Sql("INSERT INTO ps_carrier (id_carrier, name) VALUES (1, 'Poczta polska - Za pobraniem')")
        Sklep_Sql("INSERT INTO ps_address (id_address, vat_number, company, lastname, firstname, phone, city, address1, postcode) VALUES (1, '', '', 'Kowalski', 'Jan', '601', 'Kraków', 'Długa 1', '30-001'), (2, '123-456-32-18', 'Firma SA', 'Nowak', 'Anna', '602', 'Gdańsk', 'Morska 2', '80-002')")
    End Sub

    ''' <summary>
    ''' Every order has state 3, shipping 15 and a products total of 100; in Pozycje each "#"
    ''' becomes the order id, so "(#, 'T1', 60, 1)" for order 1 turns into "(1, 'T1', 60, 1)".
    ''' </summary>
    Private Sub Zamowienie(ByVal Id As Integer, ByVal Adres As Integer, ByVal Sklep As Integer, ByVal Rabat As Decimal, ByVal Pozycje As String)
        Sklep_Sql("INSERT INTO ps_orders (id_order, id_address_invoice, id_carrier, id_shop, current_state, payment, total_shipping, total_discounts, total_products_wt) VALUES (" & Id & ", " & Adres & ", 1, " & Sklep & ", 3, 'przelew na konto', 15, " & Rabat & ", 100)")
        Sklep_Sql("INSERT INTO ps_order_detail (id_order, product_reference, unit_price_tax_incl, product_quantity) VALUES " & Pozycje.Replace("#", Id.ToString))
    End Sub

    ''' <summary>
    ''' Builds one line per document, ordered by document id: type|foreign number|buffer flag|buyer
    ''' code|items as code:price x quantity, in element order.
    ''' </summary>
    Private Function Dokumenty() As String
        Return Tekst(Tabela_Select("n.TrN_TypDokumentu, n.TrN_NumerObcy, n.TrN_Bufor, k.Knt_Kod, (SELECT string_agg(t.Twr_Kod || ':' || e.TrE_Cena0 || 'x' || e.TrE_Ilosc::float, ',' ORDER BY e.TrE_TrEID) FROM cdn.TraElem e JOIN cdn.Towary t ON t.Twr_TwrId = e.TrE_TwrId WHERE e.TrE_TrNId = n.TrN_TrNID)", "cdn.TraNag n LEFT JOIN cdn.Kontrahenci k ON k.Knt_KntId = n.TrN_PodID", "", "n.TrN_TrNID"))
    End Function

    <Fact>
    Public Sub Zamowienie_staje_sie_paragonem_z_rabatem_dostawa_platnoscia_i_kategoria()
        Zamowienie(1, 1, 1, 10, "(#, 'T1', 60, 1), (#, 'T2', 20, 2)")
        Uruchom(Okno().TSB_I_PA)
        ' A discount of 10 on a total of 100 cuts each price by 10%, so T1 60 becomes 54.00 and T2
        ' 20 becomes 18.00. Shipping 15 is added as a D9 line, and a buyer without NIP gets type
        ' 305 in the buffer.
        Assert.Matches("^305\|1\|1\|KNT_\d+\|T1:54.00x1,T2:18.00x2,D9:15.00x1$", Dokumenty())
        Assert.Equal("przedpłata|SPRZEDAŻ TOWARU|Kowalski Jan|Kraków", Tekst(Tabela_Select("f.FPl_Nazwa, c.Kat_KodOgolny, k.Knt_Nazwa1, k.Knt_Miasto", "cdn.TraNag n JOIN cdn.FormyPlatnosci f ON f.FPl_FPlId = n.TrN_FPlId JOIN cdn.Kategorie c ON c.Kat_KatID = n.TrN_KatID JOIN cdn.Kontrahenci k ON k.Knt_KntId = n.TrN_PodID", "")))
        ' The imported order must be flagged in the shop so it is not imported again.
        Assert.Equal("1", Tekst(Sklep_Select("w_optimie", "ps_orders", "id_order = 1")))
    End Sub

    <Fact>
    Public Sub Nabywca_z_NIP_dostaje_fakture_i_nowego_kontrahenta_z_adresem()
        Zamowienie(2, 2, 1, 0, "(#, 'T1', 100, 1)")
        Uruchom(Okno().TSB_I_PA)
        ' A buyer with NIP gets type 302, and the NIP with its dashes removed (123-456-32-18
        ' becomes 1234563218) serves as the buyer code. The postcode 80-002 is expected to be
        ' stored as 80002.
        Assert.Equal("302|2|1|1234563218|T1:100.00x1,D9:15.00x1", Dokumenty())
        Assert.Equal("1234563218|Firma SA|602|Gdańsk|Morska 2|80002", Tekst(Tabela_Select("Knt_Nip, Knt_Nazwa1, Knt_Telefon1, Knt_Miasto, Knt_Ulica, Knt_KodPocztowy", "cdn.Kontrahenci", "Knt_KntId > 1")))
    End Sub

    <Fact>
    Public Sub Rezerwacja_RO_z_definicja_i_data_rezerwacji()
        Zamowienie(3, 1, 1, 0, "(#, 'T1', 100, 1)")
        ' The flag is shared across the whole run, so Finally resets it even when the import
        ' throws and other tests are not turned into reservations.
        GenerujDokumenty._Do_RO = True
        Try
            Uruchom(Okno().TSB_I_PA)
        Finally
            GenerujDokumenty._Do_RO = False
        End Try
        ' The reservation is expected as type 308 with definition ZI, dated five days after today.
        Assert.Equal("308|ZI|" & Format(Today.AddDays(5), "yyyy-MM-dd"), Tekst(Tabela_Select("n.TrN_TypDokumentu, d.DDf_Symbol, to_char(n.TrN_DataWys, 'YYYY-MM-DD')", "cdn.TraNag n JOIN cdn.DefDokumenty d ON d.DDf_DDfID = n.TrN_DDfId", "")))
    End Sub

    <Fact>
    Public Sub Nieznany_towar_lub_forma_dostawy_nie_zapisuje_zamowienia_i_loguje_blad()
        Zamowienie(4, 1, 1, 0, "(#, 'BRAK', 100, 1)")
        Zamowienie(5, 1, 1, 0, "(#, 'T2', 100, 1)")
        Zamowienie(9, 1, 1, 0, "(#, 'T2', 100, 1)")
        Sklep_Sql("INSERT INTO ps_carrier (id_carrier, name) VALUES (2, 'Kurier spoza listy'); UPDATE ps_orders SET id_carrier = 2 WHERE id_order = 9")
        Uruchom(Okno().TSB_I_PA)
        ' Only order 5 may produce a document: order 4 names an unknown product, and order 9 uses
        ' a carrier added just above.
        Assert.Matches("^305\|5\|[^;]*$", Dokumenty())
        ' The failed orders stay unflagged (0), so a later run can retry them.
        Assert.Equal("0;1;0", Tekst(Sklep_Select("w_optimie", "ps_orders", "id_order IN (4, 5, 9) ORDER BY id_order")))
        ' The unknown product code is expected in the log between ">>" and "<<".
        Assert.Contains(">>BRAK<<", File.ReadAllText(Plik_Logu))
        Assert.Contains("Kurier spoza listy", File.ReadAllText(Plik_Logu))
    End Sub

    <Fact>
    Public Sub Nabywca_bez_NIP_z_nazwa_ponad_50_znakow_jest_odnajdywany_przy_kolejnym_zamowieniu()
        ' The company name is over 50 characters, and the second order from the same address must
        ' still find the buyer created by the first.
        Sklep_Sql("INSERT INTO ps_address (id_address, vat_number, company) VALUES (3, '', 'Przedsiębiorstwo Handlowo-Usługowe Długa Nazwa Sp. z o.o.')")
        Zamowienie(7, 3, 1, 0, "(#, 'T1', 100, 1)")
        Uruchom(Okno().TSB_I_PA)
        Zamowienie(8, 3, 1, 0, "(#, 'T2', 100, 1)")
        Uruchom(Okno().TSB_I_PA)
        ' Expected: two documents, one distinct buyer and one new contractor besides the seeded
        ' one.
        Assert.Equal("2|1|1", Tekst(Tabela_Select("count(*), count(DISTINCT TrN_PodID), (SELECT count(*) FROM cdn.Kontrahenci WHERE Knt_KntId > 1)", "cdn.TraNag", "")))
    End Sub

    <Fact>
    Public Sub Koszt_dostawy_i_platnosci_rozlozony_na_pozycje_o_najnizszym_VAT_po_rabacie()
        ' D9 gets price number 2 equal to 8, and P4 below gets 2; both are used as costs for shop
        ' 2.
        Optima("INSERT INTO cdn.TwrCeny (TwC_TwrID, TwC_TwCNumer, TwC_Wartosc) SELECT Twr_TwrId, 2, 8 FROM cdn.Towary WHERE Twr_Kod = 'D9'")
        Optima("INSERT INTO cdn.Towary (Twr_Kod) VALUES ('P4'); INSERT INTO cdn.TwrCeny (TwC_TwrID, TwC_TwCNumer, TwC_Wartosc) SELECT Twr_TwrId, 2, 2 FROM cdn.Towary WHERE Twr_Kod = 'P4'")
        Zamowienie(6, 1, 2, 10, "(#, 'T5', 30, 1), (#, 'T1', 30, 1), (#, 'T6', 20, 2)")
        Uruchom(Okno().TSB_I_PA)
        ' After the 10% discount the items are 27, 27 and 18. The expected prices add 10.00, the
        ' D9 and P4 prices of 8 and 2, across the three 8% units: 3.34 on T5 and 3.33 on each T6.
        ' T1 at 23% keeps 27.00, and no separate delivery line follows.
        Assert.Matches("\|T5:30.34x1,T1:27.00x1,T6:21.33x2$", Dokumenty())
    End Sub

    <Fact>
    Public Sub Fiskalizacja_paragonu_spoza_bufora()
        Optima("INSERT INTO cdn.TraNag (TrN_TrNID, TrN_TypDokumentu, TrN_Rodzaj, TrN_Bufor, TrN_NumerPelny, TrN_DataDok) VALUES (901, 305, 305000, 0, 'PA/1', now()), (902, 305, 305000, 1, 'PA/2', now())")
        Uruchom(Okno().TSB_F)
        ' Only the receipt outside the buffer (901, TrN_Bufor 0) is expected to become fiscal;
        ' 902, still in the buffer, keeps 0.
        Assert.Equal("901|1;902|0", Tekst(Tabela_Select("TrN_TrNID, TrN_Fiskalna", "cdn.TraNag", "", "TrN_TrNID")))
    End Sub
End Class
