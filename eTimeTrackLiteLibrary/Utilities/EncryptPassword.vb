Imports System.Web.Security


Namespace Utilities
Public Class EncryptPassword

    ''' <summary>
    ''' Returns the MD5 digest of Password as uppercase hex, via FormsAuthentication.
    ''' </summary>
    Shared Function getEncryptedPassword(ByVal Password As String) As String
        Return FormsAuthentication.HashPasswordForStoringInConfigFile(Password, "MD5")
    End Function

End Class
End Namespace
