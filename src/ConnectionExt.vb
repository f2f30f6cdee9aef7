''' <summary>
''' Maps an ADODB connection's provider to a database kind: Jet 4.0 OLE DB means Access, and any
''' other provider means SQL Server.
''' </summary>
Public Module ConnectionExt
    Function ConnectionType(MyConnection As ADODB.Connection) As ConnectionTypeEnum
        If MyConnection.Provider = "Microsoft.Jet.OLEDB.4.0" Then
            Return ConnectionTypeEnum.Access
        Else
            Return ConnectionTypeEnum.SqlServer
        End If
    End Function
End Module
