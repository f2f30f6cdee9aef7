''' <summary>
''' Shows the user a request key built from the number MashineSerialNumber returns for the C: drive,
''' and takes back an answer key. On load, and again on Register, text_out() decides whether the
''' registration holds. When it holds, the stored names and answer key are shown, and Register saves
''' the names and closes the form.
''' </summary>
Public Class Registration

    Private Sub Registration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            lblVersion.Text &= " " & Application.ProductVersion
            Dim dd As Long = 6335737
            ' Takes the absolute value, trims the leading space Str adds and keeps the first seven
            ' digits, so -123456789 becomes 1234567.
            Dim i As Long = Val(Microsoft.VisualBasic.Left(Trim(Str(Math.Abs(MashineSerialNumber("c:\")))), 7))
            Dim p As Long
            p = dd Xor i
            ' The XOR result is shown with "-1" appended, so 42 shows as "42-1".
            txtRegKey.Text = Trim(Str(p)) & "-" & 1
            ' Fields are filled from settings only when text_out() returns True.
            If text_out() Then
                RegFirstName.Text = My.Settings.RegFirstName
                RegLastName.Text = My.Settings.RegLastName
                txtAnswerKey.Text = My.Settings.AnswerKey
            End If
        Catch ex As Exception
            ErrorReport2("Registration_Load", ex)
        End Try
    End Sub
    Private Sub btnShop_Click(sender As Object, e As EventArgs) Handles btnShop.Click
        System.Diagnostics.Process.Start("http://caltarix.example/shop/")
    End Sub
    Private Sub btnRegister_Click(sender As Object, e As EventArgs) Handles btnRegister.Click
        Try

            ' Only empty names are rejected, so a name of spaces passes.
            If RegFirstName.Text = "" Then
                MsgBox(My.Resources.CommonTranslator.msgInvalidFirstName)
                Exit Sub
            End If
            If RegLastName.Text = "" Then
                MsgBox(My.Resources.CommonTranslator.msgInvalidLastName)
                Exit Sub
            End If

            ' The answer key is set in settings before text_out() runs, and Save is called only on
            ' the success path.
            My.Settings.AnswerKey = txtAnswerKey.Text
            If text_out() Then
                My.Settings.RegFirstName = RegFirstName.Text
                My.Settings.RegLastName = RegLastName.Text
                MsgBox(My.Resources.CommonTranslator.msgRegistered)
                My.Settings.Save()
                Me.Close()
            Else
                MsgBox(My.Resources.CommonTranslator.msgRegistrationFail)
            End If
        Catch ex As Exception
            ErrorReport2("btnRegister_Click", ex)
        End Try
    End Sub

    Private Sub btnSite_Click(sender As Object, e As EventArgs) Handles btnSite.Click
        System.Diagnostics.Process.Start("http://caltarix.example")
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        Clipboard.SetText(txtRegKey.Text)
    End Sub

    Private Sub btnPaste_Click(sender As Object, e As EventArgs) Handles btnPaste.Click
        ' An empty clipboard leaves the current answer key unchanged.
        If Clipboard.GetText <> "" Then
            txtAnswerKey.Text = Clipboard.GetText
        End If
    End Sub
End Class
