''' <summary>
''' Checks the one Form_Fiskal window that Okno shows: that it starts in demo mode with an interval
''' of 2 seconds and its other defaults stored, that TSB_C pauses and resumes the timers and task
''' buttons, and that a changed interval is stored and set on Timer3 in milliseconds.
''' </summary>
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

Public Class Testy_Czuwanie
    <Fact>
    Public Sub Wstrzymanie_czuwania_wylacza_zegary_i_zadania_a_wznowienie_je_udostepnia()
        Dim f = Okno()
        f.TSB_I_PA.Checked = True
        f.TSB_C.PerformClick()
        Assert.False(f.TSB_C.Checked Or f.Timer3.Enabled Or f.Timer4.Enabled)
        Assert.False(f.TSB_I_PA.Checked Or f.TSB_I_PA.Enabled Or f.TSB_F.Enabled Or f.TSB_I_FZ.Enabled)
        Assert.Contains("wstrzymane", f.TSL_Status.Text)
        f.TSB_C.PerformClick()
        Assert.True(f.Timer3.Enabled And f.Timer4.Enabled And f.TSB_I_PA.Enabled And f.TSB_F.Enabled And f.TSB_I_FZ.Enabled)
        Assert.False(f.TSB_I_PA.Checked)
    End Sub

    <Fact>
    Public Sub Zmieniony_interwal_jest_zapisany_i_ustawia_zegar()
        Dim f = Okno()
        f.NumericUpDown1.Value = 7
        Assert.Equal("7", Rejestr_Odczytaj("Interwal", False))
        Assert.Equal(7000, f.Timer3.Interval)
        Assert.Equal(7L, f.__czas)
        ' Sets the interval back to 2, since the window and the registry are shared with the other
        ' tests, which expect it.
        f.NumericUpDown1.Value = 2
    End Sub
End Class
