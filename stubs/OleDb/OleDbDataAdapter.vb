' A small working replacement of System.Data.OleDb.OleDbDataAdapter over Npgsql, because Mono's OleDb is not
' implemented. Fill opens a closed connection for the call and closes it again, as the OleDb adapter did;
' the columns are named as the server names them.
Imports Npgsql

Namespace Global.System.Data.OleDb

    Public Class OleDbDataAdapter

        Public Property SelectCommand() As OleDbCommand

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return Run(Function(a) a.Fill(dataSet))
        End Function

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return Run(Function(a) a.Fill(dataTable))
        End Function

        Private Function Run(ByVal fill As Func(Of NpgsqlDataAdapter, Integer)) As Integer
            Dim conn As OleDbConnection = SelectCommand.Connection
            If conn Is Nothing Then
                Throw New InvalidOperationException("Fill: SelectCommand.Connection property has not been initialized.")
            End If
            SyncLock conn
                Dim opened As Boolean = False
                If conn.State <> ConnectionState.Open Then
                    conn.Open()
                    opened = True
                End If
                Try
                    Using cmd = SelectCommand.ToNpgsql("Fill"), a As New NpgsqlDataAdapter(cmd)
                        Return fill(a)
                    End Using
                Finally
                    If opened Then conn.Close()
                End Try
            End SyncLock
        End Function

    End Class

End Namespace
