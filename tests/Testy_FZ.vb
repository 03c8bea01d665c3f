Imports System.IO

''' <summary>
''' xUnit builds a new instance for each test, so every test starts from emptied tables with items
''' T1 and T2 in the ERP, shop products 1 and 2 bearing those codes, product 3 with an empty code,
''' and currency 2 as EUR.
''' </summary>
Public Class Testy_FZ
    Public Sub New()
        Wyczysc()
        Optima("INSERT INTO cdn.Towary (Twr_Kod) VALUES ('T1'), ('T2')")
        Sklep_Sql("INSERT INTO product (id, code) VALUES (1, 'T1'), (2, 'T2'), (3, '')")
        Sklep_Sql("INSERT INTO currency (id, symbol) VALUES (2, 'EUR')")
    End Sub

    ''' <summary>
    ''' One row per document in ID order, as type|buffer|foreign number|currency|contractor|lines,
    ''' each line code:price x quantity.
    ''' </summary>
    Private Function Dokumenty() As String
        Return Tekst(Tabela_Select("n.TrN_TypDokumentu, n.TrN_Bufor, n.TrN_NumerObcy, n.TrN_Waluta, k.Knt_Kod, (SELECT string_agg(t.Twr_Kod || ':' || e.TrE_CenaWWD || 'x' || e.TrE_IloscJM::float, ',' ORDER BY e.TrE_TrEID) FROM cdn.TraElem e JOIN cdn.Towary t ON t.Twr_TwrId = e.TrE_TwrId WHERE e.TrE_TrNId = n.TrN_TrNID)", "cdn.TraNag n JOIN cdn.Kontrahenci k ON k.Knt_KntId = n.TrN_PodID", "", "n.TrN_TrNID"))
    End Function

    <Fact>
    Public Sub Dostawa_w_EUR_staje_sie_faktura_zakupu()
        Sklep_Sql("INSERT INTO delivery (id, currency_id) VALUES (7, 2); INSERT INTO delivery_position (delivery_id, product_id, price, quantity) VALUES (7, 1, 12.5, 3), (7, 2, 4, 10)")
        Uruchom(Okno().TSB_I_FZ)
        Assert.Equal("301|1|Id_delivery = 7|EUR|!NIEOKREŚLONY!|T1:12.50x3,T2:4.00x10", Dokumenty())
        Assert.Equal("1", Tekst(Sklep_Select("W_Optimie", "delivery", "id = 7")))
    End Sub

    <Fact>
    Public Sub Towar_bez_kodu_wstrzymuje_dostawe_a_brak_waluty_daje_PLN()
        ' Delivery 8 holds product 3, which has no code; delivery 9 names currency 5, which the
        ' currency table lacks.
        Sklep_Sql("INSERT INTO delivery (id, currency_id) VALUES (8, 2), (9, 5); INSERT INTO delivery_position (delivery_id, product_id, price, quantity) VALUES (8, 1, 1, 1), (8, 3, 1, 1), (9, 2, 6, 1)")
        Uruchom(Okno().TSB_I_FZ)
        Assert.Equal("301|1|Id_delivery = 9|PLN|!NIEOKREŚLONY!|T2:6.00x1", Dokumenty())
        ' 8|0;9|1 means only delivery 9 is marked as brought into the ERP.
        Assert.Equal("8|0;9|1", Tekst(Sklep_Select("id, W_Optimie", "delivery", "1 ORDER BY id")))
        Assert.Contains("towar nie posiada kodu", File.ReadAllText(Plik_Logu))
    End Sub
End Class
