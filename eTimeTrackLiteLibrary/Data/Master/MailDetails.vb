Namespace Data.Master
''' <summary>
''' Bundles the settings needed to send mail through an SMTP server. The class only stores them; it
''' opens no connection and checks no value.
''' </summary>
Public Class MailDetails
    Private memail As String
    Private mSMTPHost As String
    ''' <summary>
    ''' The port is a string, so any text is accepted and converting it to a number is left to the
    ''' code that uses it.
    ''' </summary>
    Private mPort As String
    Private mEnableSSL As Boolean
    Private mSMTPUserName As String
    ''' <summary>
    ''' Stored and returned exactly as given; the class applies no transformation to it.
    ''' </summary>
    Private mSMTPPassword As String
    Public Property email() As String
        Get
            Return memail
        End Get
        Set(ByVal value As String)
            memail = value
        End Set
    End Property

    Public Property SMTPHost() As String
        Get
            Return mSMTPHost
        End Get
        Set(ByVal value As String)
            mSMTPHost = value
        End Set
    End Property

    Public Property Port() As String
        Get
            Return mPort
        End Get
        Set(ByVal value As String)
            mPort = value
        End Set
    End Property

    ''' <summary>
    ''' False until set.
    ''' </summary>
    Public Property EnableSSL() As Boolean
        Get
            Return mEnableSSL
        End Get
        Set(ByVal value As Boolean)
            mEnableSSL = value
        End Set
    End Property

    Public Property SMTPUserName() As String
        Get
            Return mSMTPUserName
        End Get
        Set(ByVal value As String)
            mSMTPUserName = value
        End Set
    End Property

    Public Property SMTPPassword() As String
        Get
            Return mSMTPPassword
        End Get
        Set(ByVal value As String)
            mSMTPPassword = value
        End Set
    End Property

End Class
End Namespace
