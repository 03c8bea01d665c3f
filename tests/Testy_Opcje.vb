Imports System.IO
Imports System.Windows.Forms

Public Class Testy_Opcje
    ''' <summary>
    ''' Picks the grid row whose first cell holds the given setting name; First throws when no row
    ''' matches, so a renamed setting fails the test at once.
    ''' </summary>
    Private Function Wiersz(ByVal o As Form_Opcje, ByVal Nazwa As String) As DataGridViewRow
        Return o.Siatka.Rows.Cast(Of DataGridViewRow).First(Function(w) w.Cells(0).Value = Nazwa)
    End Function

    ''' <summary>
    ''' Reads the date setting and the password through the settings grid and checks that both reach
    ''' the registry on save, the password in a different stored form.
    ''' </summary>
    <Fact>
    Public Sub Wartosc_i_haslo_zmienione_w_oknie_ustawien_sa_zapisane()
        Dim o = Okno()._Form_Opcje
        o.Parametry = Okno().DGV_Par_Dodatkowe
        o.Show()
        Assert.Equal("2012-10-30", Wiersz(o, "Paragony od dnia (yyyy-mm-dd)").Cells(1).Value)
        Wiersz(o, "Paragony od dnia (yyyy-mm-dd)").Cells(1).Value = "2020-01-01"
        Wiersz(o, "Nakladka_Haslo").Cells(1).Value = "tajne"
        ' Saving is expected to hide the window as well as write the values.
        o.Zapisz.PerformClick()
        Assert.False(o.Visible)
        Assert.Equal("2020-01-01", Rejestr_Odczytaj("Paragony od dnia (yyyy-mm-dd)", False))
        Assert.NotEqual("tajne", Rejestr_Odczytaj("Nakladka_Haslo", False))
        ' The stored password differs from what was typed, yet JK_Kr applied to it gives the typed
        ' text back.
        Assert.Equal("tajne", JK_Kr(Rejestr_Odczytaj("Nakladka_Haslo", False), False))
        ' Puts the default date and an empty password back so later tests start from the same
        ' registry state.
        Rejestr_Zapisz("Paragony od dnia (yyyy-mm-dd)", "2012-10-30", False)
        Rejestr_Zapisz("Nakladka_Haslo", "", False)
    End Sub

    <Fact>
    Public Sub Blad_trafia_do_logu_a_zwykly_opis_nie()
        Okno()
        ' The "#C" prefix marks an error: its text must reach the log file with the prefix
        ' stripped, while the plain description below must not be logged.
        Form_Status_Dodaj_Opis("#CBłąd testowy" & vbNewLine & "druga linia")
        Form_Status_Dodaj_Opis("Opis testowy")
        Dim Log = File.ReadAllText(Plik_Logu)
        Assert.Contains("Błąd testowy", Log)
        Assert.DoesNotContain("#C", Log)
        Assert.DoesNotContain("Opis testowy", Log)
    End Sub
End Class
