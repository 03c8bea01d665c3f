''' <summary>
''' Stock export tests run against two Optima databases, where passing True picks the second firm,
''' and one shop. The constructor empties goods, warehouses, quantities and attributes in both
''' firms, defines the WYSYLAJ_STAN attribute, and seeds both firms and the shop with stale
''' quantities. Stany joins the shop's per-warehouse rows and its product and stock quantities into
''' one string, which each test compares after running a toolbar action. The registry is set to
''' export from both firms.
''' </summary>
Public Class Testy_Stany
    Public Sub New()
        Wyczysc()
        For Each Firma In {False, True}
            Optima("DELETE FROM cdn.Towary; DELETE FROM cdn.Magazyny; DELETE FROM cdn.TwrIlosci; DELETE FROM cdn.DefAtrybuty; DELETE FROM cdn.TwrAtrybuty; INSERT INTO cdn.DefAtrybuty (DeA_DeAId, DeA_Kod) VALUES (1, 'WYSYLAJ_STAN')", Firma)
        Next
        ' Firm 1: S1 with 7 available on its latest day, S2 without the attribute, S3 with nothing available.
        Optima("INSERT INTO cdn.Magazyny (Mag_MagId, Mag_Symbol) VALUES (1, 'MAG'); INSERT INTO cdn.Towary (Twr_TwrId, Twr_Kod) VALUES (1, 'S1'), (2, 'S2'), (3, 'S3');" &
               "INSERT INTO cdn.TwrAtrybuty (TwA_TwrId, TwA_DeAId, TwA_WartoscTxt) VALUES (1, 1, 'tak'), (3, 1, 'TAK');" &
               "INSERT INTO cdn.TwrIlosci (TwI_TwrId, TwI_MagId, TwI_Data, TwI_Ilosc, TwI_Rezerwacje) VALUES (1, 1, current_date - 10, 50, 0), (1, 1, current_date - 1, 10, 3), (1, 1, current_date + 1, 99, 0), (2, 1, current_date, 5, 0)")
        ' Firm 2, in the second database: S9 in MAG_B.
        Optima("INSERT INTO cdn.Magazyny (Mag_MagId, Mag_Symbol) VALUES (5, 'MAG_B'); INSERT INTO cdn.Towary (Twr_TwrId, Twr_Kod) VALUES (9, 'S9'); INSERT INTO cdn.TwrAtrybuty (TwA_TwrId, TwA_DeAId, TwA_WartoscTxt) VALUES (9, 1, 'TAK')", True)
        Sklep_Sql("INSERT INTO ps_product_attribute (id_product_attribute, reference, quantity) VALUES (1, 'S1', 0), (3, 'S3', 5), (9, 'S9', 5)")
        Sklep_Sql("INSERT INTO ps_stock_available (id_product_attribute, quantity) VALUES (1, 0), (3, 5), (9, 5)")
        Rejestr_Zapisz("Wysyłaj stany z 1 lub 2 firm", "2", False)
    End Sub

    Private Function Stany() As String
        Return Tekst(Sklep_Select("stmag_kodtowaru, stmag_magazyn, stmag_ilosc", "stany_magazynowe", "1 ORDER BY stmag_kodtowaru, stmag_magazyn")) & " / " &
            Tekst(Sklep_Select("a.reference, a.quantity, s.quantity", "ps_product_attribute a JOIN ps_stock_available s ON s.id_product_attribute = a.id_product_attribute", "1 ORDER BY a.reference"))
    End Function

    <Fact>
    Public Sub Stany_sa_wysylane_i_aktualizowane_z_obu_firm()
        Optima("INSERT INTO cdn.TwrIlosci (TwI_TwrId, TwI_MagId, TwI_Data, TwI_Ilosc) VALUES (9, 5, current_date, 4)", True)
        Uruchom(Okno().TSB_S)
        ' For S1 the latest row not after today wins: 10 minus 3 reserved gives 7. The older 50
        ' and the future 99 are ignored. S2 is skipped since it lacks the attribute. The attribute
        ' is matched ignoring case ('tak' and 'TAK'). S3 has no quantity and gets 0, and S9 gets 4
        ' from the second firm.
        Assert.Equal("S1|MAG|7;S3|MAG|0;S9|MAG_B|4 / S1|7|7;S3|0|0;S9|4|4", Stany())
        Optima("UPDATE cdn.TwrIlosci SET TwI_Ilosc = 12 WHERE TwI_TwrId = 1 AND TwI_Data = current_date - 1")
        Uruchom(Okno().TSB_S)
        ' Raising that row to 12 gives 12 minus 3 = 9.
        Assert.Equal("S1|MAG|9;S3|MAG|0;S9|MAG_B|4 / S1|9|9;S3|0|0;S9|4|4", Stany())
    End Sub

    <Fact>
    Public Sub Zerowanie_stanow_towarow_bez_dostepnej_ilosci_w_obu_firmach()
        Sklep_Sql("INSERT INTO stany_magazynowe (stmag_kodtowaru, stmag_magazyn, stmag_ilosc) VALUES ('S1', 'MAG', 7), ('S3', 'MAG', 5), ('S9', 'MAG_B', 5)")
        Uruchom(Okno().TSB_S_zeruj)
        ' Zeroing clears S3 and S9, which have nothing available, in both shop tables. S1 keeps
        ' its warehouse row of 7.
        Assert.Equal("S1|MAG|7;S3|MAG|0;S9|MAG_B|0 / S1|0|0;S3|0|0;S9|0|0", Stany())
    End Sub
    <Fact>
    Public Sub Sklep_dostaje_sume_magazynow_a_zerowanie_pomija_towar_dostepny_w_innym_magazynie()
        ' S1: 7 in MAG and 5 in MAG1; S3: nothing in MAG, 4 in MAG1.
        Optima("INSERT INTO cdn.Magazyny (Mag_MagId, Mag_Symbol) VALUES (2, 'MAG1'); INSERT INTO cdn.TwrIlosci (TwI_TwrId, TwI_MagId, TwI_Data, TwI_Ilosc) VALUES (1, 2, current_date, 5), (3, 2, current_date, 4)")
        ' Warehouses are listed with ";" and restored in Finally so other tests see only MAG.
        Rejestr_Zapisz("Magazyny firma 1", "MAG;MAG1", False)
        Try
            Uruchom(Okno().TSB_S, Okno().TSB_S_zeruj)
        Finally
            Rejestr_Zapisz("Magazyny firma 1", "MAG", False)
        End Try
        ' The shop gets the sum over the listed warehouses: S1 7+5 = 12 and S3 0+4 = 4. Zeroing
        ' leaves S3 alone because MAG1 still has stock.
        Assert.Equal("S1|MAG|7;S1|MAG1|5;S3|MAG|0;S3|MAG1|4;S9|MAG_B|0 / S1|12|12;S3|4|4;S9|0|0", Stany())
    End Sub
End Class
