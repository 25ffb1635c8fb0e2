' A small working replacement of System.Data.OleDb.OleDbConnection over Npgsql, because Mono's OleDb is not
' implemented. Only "Provider=PGNP.1" (PostgreSQL) connection strings open; other providers fail at Open.
Imports Npgsql

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private _connectionString As String = ""
        Friend Pg As NpgsqlConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString() As String
            Get
                Return _connectionString
            End Get
            Set(ByVal value As String)
                _connectionString = If(value, "")
            End Set
        End Property

        Private Function Keys() As Common.DbConnectionStringBuilder
            Dim b As New Common.DbConnectionStringBuilder()
            b.ConnectionString = _connectionString
            Return b
        End Function

        Private Function Key(ByVal b As Common.DbConnectionStringBuilder, ByVal name As String) As String
            Dim v As Object = Nothing
            If b.TryGetValue(name, v) Then Return Trim(CStr(v))
            Return ""
        End Function

        ''' <summary>The provider name of the connection string, as OLE DB answers it.</summary>
        Public ReadOnly Property Provider() As String
            Get
                Try
                    Return Key(Keys(), "Provider")
                Catch ex As ArgumentException
                    Dim m = Text.RegularExpressions.Regex.Match(_connectionString, "(?:^|;)\s*Provider\s*=\s*([^;]*)", Text.RegularExpressions.RegexOptions.IgnoreCase)
                    Return If(m.Success, m.Groups(1).Value.Trim(), "")
                End Try
            End Get
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                If Pg Is Nothing Then Return ConnectionState.Closed
                Return Pg.State
            End Get
        End Property

        Public Sub Open()
            If State = ConnectionState.Open Then
                Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            End If
            Dim prov As String = Provider
            If prov = "" Then
                Throw New ArgumentException("An OLE DB Provider was not specified in the ConnectionString. An example would be, 'Provider=SQLOLEDB;'.")
            End If
            If Not String.Equals(prov, "PGNP.1", StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("The '" & prov & "' provider is not available on this server.")
            End If
            ' Provider=PGNP.1;Data Source=host;Initial Catalog=db;User ID=..;Password=..;Extended Properties="PORT=n"
            Dim b = Keys()
            Dim pgb As New NpgsqlConnectionStringBuilder()
            pgb.Host = Key(b, "Data Source")
            pgb.Database = Key(b, "Initial Catalog")
            pgb.Username = Key(b, "User ID")
            pgb.Password = Key(b, "Password")
            For Each part As String In Key(b, "Extended Properties").Split(";"c)
                Dim kv() As String = part.Split("="c)
                If kv.Length = 2 AndAlso String.Equals(kv(0).Trim(), "PORT", StringComparison.OrdinalIgnoreCase) Then
                    pgb.Port = CInt(kv(1).Trim())
                End If
            Next
            If Pg IsNot Nothing Then Pg.Dispose()
            Pg = New NpgsqlConnection(pgb.ConnectionString)
            Try
                Pg.Open()
            Catch ex As Exception
                Pg.Dispose()
                Pg = Nothing
                ' Npgsql says only "Exception while connecting"; the reason is in the inner exception.
                If ex.InnerException Is Nothing Then Throw
                Throw New InvalidOperationException(ex.Message & ": " & ex.InnerException.Message, ex)
            End Try
        End Sub

        ' Close and Dispose hand the Npgsql connection back to its pool; a later Open makes a new one, so a
        ' closed or disposed connection can be opened again.
        Public Sub Close()
            If Pg IsNot Nothing Then
                Pg.Dispose()
                Pg = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

    End Class

End Namespace
