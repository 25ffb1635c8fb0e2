Namespace Data.Common
''' <summary>
''' Pairs an Id with a Name, both kept as strings so numeric and text keys fit alike. Neither is
''' checked or given a default, so both start as Nothing.
''' </summary>
Public Class RecordList
    Private mId As String
    Private mName As String
    Public Property Id() As String
        Get
            Return mId
        End Get
        Set(ByVal value As String)
            mId = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

End Class
End Namespace
