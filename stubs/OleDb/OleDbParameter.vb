' A small working replacement of System.Data.OleDb's OleDbParameter, OleDbParameterCollection and OleDbType,
' because Mono's OleDb is not implemented. Parameters bind to '?' by position; names and types are kept
' only as given (see OleDbCommand).

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        [Date] = 7
    End Enum

    Public Class OleDbParameter
        Public Property ParameterName() As String
        Public Property OleDbType() As OleDbType
        Public Property Value() As Object
    End Class

    Public Class OleDbParameterCollection
        Private _list As New Collections.Generic.List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            _list.Add(p)
            Return p
        End Function

        Public Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType) As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = parameterName, .OleDbType = oleDbType}
            _list.Add(p)
            Return p
        End Function

        Public Sub Clear()
            _list.Clear()
        End Sub

        Friend ReadOnly Property Count() As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Friend ReadOnly Property Item(ByVal index As Integer) As OleDbParameter
            Get
                Return _list(index)
            End Get
        End Property
    End Class

End Namespace
