Namespace Data.Common
''' <summary>
''' Carries a single error message text, which starts as an empty string rather than Nothing.
''' </summary>
Public Class ErrorObj
    Private mMessage As String = ""
    Public Property Message() As String
        Get
            Return mMessage
        End Get
        Set(ByVal value As String)
            mMessage = value
        End Set
    End Property

End Class
End Namespace
