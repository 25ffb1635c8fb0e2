' A small working replacement of System.Data.OleDb.OleDbDataReader over Npgsql, because Mono's OleDb is not
' implemented. It holds the rows of the first result, read in full when the command ran, so the connection is
' free again at once. Column names are looked up without regard to case (PostgreSQL answers them lower-case).
Imports Npgsql

Namespace Global.System.Data.OleDb

    Public Class OleDbDataReader
        Implements IDisposable

        Private _names() As String
        Private _rows As New Collections.Generic.List(Of Object())
        Private _row As Integer = -1
        Private _recordsAffected As Integer

        Friend Sub New(ByVal r As NpgsqlDataReader)
            ReDim _names(r.FieldCount - 1)
            For i As Integer = 0 To r.FieldCount - 1
                _names(i) = r.GetName(i)
            Next
            While r.Read()
                Dim values(r.FieldCount - 1) As Object
                r.GetValues(values)
                _rows.Add(values)
            End While
            r.Close()
            _recordsAffected = r.RecordsAffected
        End Sub

        Public Function Read() As Boolean
            If _row < _rows.Count Then _row += 1
            Return _row < _rows.Count
        End Function

        Public ReadOnly Property HasRows() As Boolean
            Get
                Return _rows.Count > 0
            End Get
        End Property

        Public ReadOnly Property FieldCount() As Integer
            Get
                Return _names.Length
            End Get
        End Property

        Public ReadOnly Property RecordsAffected() As Integer
            Get
                Return _recordsAffected
            End Get
        End Property

        Public Function GetName(ByVal ordinal As Integer) As String
            Return _names(ordinal)
        End Function

        Private Function Ordinal(ByVal name As String) As Integer
            Dim i As Integer = Array.IndexOf(_names, name)
            If i < 0 Then i = Array.FindIndex(_names, Function(s) String.Equals(s, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException(name)
            Return i
        End Function

        Public Function GetValue(ByVal ordinal As Integer) As Object
            If _row < 0 OrElse _row >= _rows.Count Then
                Throw New InvalidOperationException("No data exists for the row/column.")
            End If
            Return _rows(_row)(ordinal)
        End Function

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(Ordinal(name))
            End Get
        End Property

        ''' <summary>
        ''' In this stub, Close only moves past the last row, so a later Read returns False. The
        ''' System.Data.OleDb reader instead throws InvalidOperationException when Read is called
        ''' after Close.
        ''' </summary>
        Public Sub Close()
            _row = _rows.Count
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

    End Class

End Namespace
