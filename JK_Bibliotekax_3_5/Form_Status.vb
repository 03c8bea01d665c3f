Imports System.IO
''' <summary>
''' Status window: one line per Form_Status_Dodaj_Opis call, errors in red and notices in blue.
''' The window created last is the one written to; closing only hides it.
''' </summary>
Public Class Form_Status
    Inherits Form

    Public Lista As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .HeaderStyle = ColumnHeaderStyle.None, .FullRowSelect = True}

    Public Sub New()
        Text = "Status"
        Size = New Size(760, 400)
        Lista.Columns.Add("Opis", 2000)
        Controls.Add(Lista)
        _Form_Status = Me
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
        MyBase.OnFormClosing(e)
    End Sub
End Class

Public Module Module_JK_Status
    Friend _Form_Status As Form_Status

    ''' <summary>The log of errors, beside the program (the current folder changes at the ERP login).</summary>
    Public ReadOnly Plik_Logu As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JK_Bledy.log")

    ''' <summary>
    ''' Adds Opis as a line in the status window. A leading #C marks an error, #P a notice; the mark
    ''' is not shown. An error goes to the log file with _Bledy_Do_Logu and shows the window with
    ''' _Bledy_Do_Statusu.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(ByVal Opis As String)
        Dim Znak = Left(Opis, 2)
        If Znak = "#C" Or Znak = "#P" Then Opis = Mid(Opis, 3)
        If _Form_Status Is Nothing OrElse _Form_Status.IsDisposed Then _Form_Status = New Form_Status
        Dim Wiersz = _Form_Status.Lista.Items.Add(Format(Now, "yyyy-MM-dd HH:mm:ss") & "  " & Opis.Replace(vbNewLine, " "))
        Wiersz.ForeColor = IIf(Znak = "#C", Color.Red, IIf(Znak = "#P", Color.Blue, Color.Black))
        Wiersz.EnsureVisible()
        If Znak = "#C" Then
            If _Bledy_Do_Logu Then File.AppendAllText(Plik_Logu, Format(Now, "yyyy-MM-dd HH:mm:ss") & "  " & Opis & vbNewLine)
            If _Bledy_Do_Statusu Then _Form_Status.Show()
        End If
    End Sub
End Module
