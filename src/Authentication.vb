''' <summary>
''' Checks the administrator of the restaurant tablets against the login and password that the
''' Settings window keeps.
''' </summary>
Module Authentication
    ''' <summary>
    ''' Answers an empty string when Login is the admin's login and Md5Password the MD5 of the
    ''' admin's password in hex, in either case; otherwise the message that the login or the
    ''' password is wrong, also while no admin is set.
    ''' </summary>
    Public Function CheckAdminAuthentication(Login As String, Md5Password As String) As String
        If My.Settings.AdminLogin <> "" AndAlso Login = My.Settings.AdminLogin AndAlso
           String.Equals(Md5Password, Md5Hex(My.Settings.AdminPassword), StringComparison.OrdinalIgnoreCase) Then
            Return ""
        End If
        Return My.Resources.CommonTranslator.msgWrongLoginOrPassword
    End Function

    Private Function Md5Hex(Text As String) As String
        Using md5 = System.Security.Cryptography.MD5.Create()
            Return String.Concat(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Text)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function
End Module
