Public Class Testy_Okno
    <Fact>
    Public Sub Okno_startuje_w_wersji_demo()
        Dim f = Okno()
        Assert.Contains("wersja demo", f.Text)
        Assert.True(f.JK_Status_Bar.Visible And f.TSL_Status.Visible)
        Assert.Equal("2", Rejestr_Odczytaj("Interwal", False))
        Assert.Equal(2000, f.Timer3.Interval)
        Assert.False(f.TSB_S.Visible Or f.TSB_S_zeruj.Visible)
        Assert.Equal("2012-10-30", Rejestr_Odczytaj("Paragony od dnia (yyyy-mm-dd)", False))
    End Sub
End Class
