' Stand-in for MSDASC.DataLinks, the Windows data-link dialog (COM): PromptEdit shows the
' connection's string in a small dialog to edit.
Public Class DataLinks
    ''' <summary>
    ''' OK sets the edited string on the connection and returns True; Cancel returns False.
    ''' </summary>
    Public Function PromptEdit(ByRef ppADOConnection As Object) As Boolean
        Using dialog As New Form With {.Text = "Data Link Properties", .Width = 560, .Height = 140, .FormBorderStyle = FormBorderStyle.FixedDialog,
                                       .StartPosition = FormStartPosition.CenterScreen, .MinimizeBox = False, .MaximizeBox = False}
            Dim connectionString As New TextBox With {.Name = "txtConnectionString", .Text = ppADOConnection.ConnectionString, .Left = 10, .Top = 12, .Width = 525}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 370, .Top = 50}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Left = 455, .Top = 50}
            dialog.Controls.AddRange({connectionString, ok, cancel})
            dialog.AcceptButton = ok
            dialog.CancelButton = cancel
            If dialog.ShowDialog() <> DialogResult.OK Then Return False
            ppADOConnection.ConnectionString = connectionString.Text
            Return True
        End Using
    End Function
End Class
