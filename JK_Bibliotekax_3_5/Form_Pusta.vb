''' <summary>
''' Base of the program's windows: a status bar at the bottom (TSL_Status and a link that opens the
''' settings window _Form_Opcje) and the program's own settings DGV_Par_Dodatkowe, pairs
''' {name, default}, whose missing keys get their defaults before the Load event.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public JK_Status_Bar As New Panel With {.Dock = DockStyle.Bottom, .Height = 22}
    Public TS_Lewy As New StatusStrip With {.Dock = DockStyle.Fill, .SizingGrip = False}
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Public TSL_Opcje As New ToolStripStatusLabel("Ustawienia") With {.IsLink = True}
    Public _Form_Opcje As New Form_Opcje
    Public DGV_Par_Dodatkowe As ArrayList

    Public Sub New()
        TS_Lewy.Items.AddRange(New ToolStripItem() {TSL_Status, TSL_Opcje})
        JK_Status_Bar.Controls.Add(TS_Lewy)
        Controls.Add(JK_Status_Bar)
        AddHandler TSL_Opcje.Click, Sub() Pokaz_Opcje()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If DGV_Par_Dodatkowe IsNot Nothing Then
            For Each Para As String() In DGV_Par_Dodatkowe
                If Not Rejestr_Czy_jest(Para(0), False) Then Rejestr_Zapisz(Para(0), Para(1), False)
            Next
        End If
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>Shows the settings window normal-sized on screen, whatever the designer set on it.</summary>
    Public Sub Pokaz_Opcje()
        _Form_Opcje.Parametry = DGV_Par_Dodatkowe
        _Form_Opcje.WindowState = FormWindowState.Normal
        _Form_Opcje.StartPosition = FormStartPosition.CenterScreen
        _Form_Opcje.Size = New Size(760, 520)
        _Form_Opcje.ShowDialog()
    End Sub
End Class
