' Holds one user record for a device as plain get/set properties: a PIN, a name, an Integer FID, a
' privilege value and fingerprint template text.
Namespace Data.Master
Public Class DeviceUser
    ''' <summary>
    ''' The PIN is a String, so leading zeros are kept as given.
    ''' </summary>
    Private mUserPin As String
    Private mUserName As String
    Private mFID As Integer
    Private mPrivilege As String
    ''' <summary>
    ''' Templates are stored as a single String; the class does not split, encode or check them.
    ''' </summary>
    Private mFingerPrintTemplates As String

    Public Property UserPin() As String
        Get
            Return mUserPin
        End Get
        Set(ByVal value As String)
            mUserPin = value
        End Set
    End Property


    Public Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal value As String)
            mUserName = value
        End Set
    End Property
    Public Property FID() As Integer
        Get
            Return mFID
        End Get
        Set(ByVal value As Integer)
            mFID = value
        End Set
    End Property

    Public Property Privilege() As String
        Get
            Return mPrivilege
        End Get
        Set(ByVal value As String)
            mPrivilege = value
        End Set
    End Property

    Public Property FingerPrintTemplates() As String
        Get
            Return mFingerPrintTemplates
        End Get
        Set(ByVal value As String)
            mFingerPrintTemplates = value
        End Set
    End Property

End Class
End Namespace
