' A small working replacement of System.Data.OleDb.OleDbCommand over Npgsql, because Mono's OleDb is not
' implemented. '?' markers are bound by position (not inside quoted text) and values go to the server untyped,
' so PostgreSQL reads them as it reads quoted literals. Readers are read to the end at once, so a reader left
' open never blocks a later command on the same connection. Dispose leaves the command usable.
Imports Npgsql
Imports NpgsqlTypes

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Implements IDisposable

        Private _parameters As New OleDbParameterCollection
        Public Property CommandText() As String = ""
        Public Property CommandType() As CommandType = CommandType.Text
        Public Property CommandTimeout() As Integer = 30
        Public Property Connection() As OleDbConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            CommandText = cmdText
        End Sub

        Public ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        ''' <summary>An NpgsqlCommand on the open connection, with each '?' outside quotes turned into @pN.</summary>
        Friend Function ToNpgsql(ByVal method As String) As NpgsqlCommand
            If Connection Is Nothing Then
                Throw New InvalidOperationException(method & ": Connection property has not been initialized.")
            End If
            If Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException(method & " requires an open and available Connection. The connection's current state is closed.")
            End If
            Dim sql As New Text.StringBuilder()
            Dim quote As Char = Nothing
            Dim n As Integer = 0
            For Each c As Char In If(CommandText, "")
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                    sql.Append(c)
                ElseIf c = "'"c OrElse c = """"c Then
                    quote = c
                    sql.Append(c)
                ElseIf c = "?"c Then
                    n += 1
                    sql.Append("@p" & n)
                Else
                    sql.Append(c)
                End If
            Next
            Dim cmd As New NpgsqlCommand(sql.ToString(), Connection.Pg)
            cmd.CommandTimeout = CommandTimeout
            For i As Integer = 0 To Math.Min(n, _parameters.Count) - 1
                cmd.Parameters.Add(ToUntyped("p" & (i + 1), _parameters.Item(i).Value))
            Next
            Return cmd
        End Function

        Private Shared Function ToUntyped(ByVal name As String, ByVal value As Object) As NpgsqlParameter
            Dim p As New NpgsqlParameter(name, NpgsqlDbType.Unknown)
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                p.Value = DBNull.Value
            ElseIf TypeOf value Is Byte() Then
                p.NpgsqlDbType = NpgsqlDbType.Bytea
                p.Value = value
            ElseIf TypeOf value Is Date Then
                p.Value = CDate(value).ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", Globalization.CultureInfo.InvariantCulture)
            ElseIf TypeOf value Is Boolean Then
                p.Value = If(CBool(value), "-1", "0")
            ElseIf TypeOf value Is IFormattable Then
                p.Value = CType(value, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture)
            Else
                p.Value = value.ToString()
            End If
            Return p
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Using cmd = ToNpgsql("ExecuteReader")
                SyncLock Connection
                    Using r = cmd.ExecuteReader()
                        Return New OleDbDataReader(r)
                    End Using
                End SyncLock
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = ToNpgsql("ExecuteNonQuery")
                SyncLock Connection
                    Return cmd.ExecuteNonQuery()
                End SyncLock
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd = ToNpgsql("ExecuteScalar")
                SyncLock Connection
                    Return cmd.ExecuteScalar()
                End SyncLock
            End Using
        End Function

        ' Nothing is held between calls, so there is nothing to free and the command stays usable.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
