Namespace Global.ZALDEMEX_ClassLibrary
    ''' <summary>
    ''' The maker's class library: ENCRYPT and DECRYPT of the lines of Accounts.dat. One cipher,
    ''' modGeneral's, serves them and the bare Decrypt calls alike.
    ''' </summary>
    Public Class ZALDEMEX_Libary
        Public Shared Function ENCRYPT(ByVal value As String) As String
            Return Global.IconTray.modGeneral.Encrypt(value)
        End Function

        Public Shared Function DECRYPT(ByVal value As String) As String
            Return Global.IconTray.modGeneral.Decrypt(value)
        End Function
    End Class
End Namespace
