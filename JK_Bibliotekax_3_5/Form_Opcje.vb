''' <summary>
''' Settings window: a grid of name and value for the connection settings and every pair of
''' Parametry. Each time it is shown it holds the stored values (the default where the key is
''' missing); Zapisz stores them, passwords (names with "Haslo") through JK_Kr.
''' </summary>
Public Class Form_Opcje
    Inherits Form

    Public Parametry As ArrayList
    Public Siatka As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Public Zapisz As New Button With {.Text = "Zapisz", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Ustawienia"
        Siatka.Columns.Add("Nazwa", "Nazwa")
        Siatka.Columns.Add("Wartosc", "Wartość")
        Siatka.Columns(0).ReadOnly = True
        Controls.Add(Siatka)
        Controls.Add(Zapisz)
        AddHandler Zapisz.Click, AddressOf Zapisz_Click
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        If Visible Then Wypelnij()
        MyBase.OnVisibleChanged(e)
    End Sub

    Private Sub Wypelnij()
        Siatka.Rows.Clear()
        For Each Nazwa In Ustawienia_Polaczenia
            Dim Wartosc = Rejestr_Odczytaj(Nazwa, False)
            Siatka.Rows.Add(Nazwa, If(Nazwa.Contains("Haslo"), JK_Kr(Wartosc, False), Wartosc))
        Next
        If Parametry IsNot Nothing Then
            For Each Para As String() In Parametry
                Siatka.Rows.Add(Para(0), IIf(Rejestr_Czy_jest(Para(0), False), Rejestr_Odczytaj(Para(0), False), Para(1)))
            Next
        End If
    End Sub

    Private Sub Zapisz_Click(ByVal sender As Object, ByVal e As EventArgs)
        For Each Wiersz As DataGridViewRow In Siatka.Rows
            Dim Nazwa As String = Wiersz.Cells(0).Value
            Dim Wartosc As String = Wiersz.Cells(1).Value & ""
            Rejestr_Zapisz(Nazwa, If(Nazwa.Contains("Haslo"), JK_Kr(Wartosc, True), Wartosc), False)
        Next
        DialogResult = DialogResult.OK
        Hide()
    End Sub
End Class
