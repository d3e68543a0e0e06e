' Stands in for Microsoft SQL Server, the destination of every SqlConnection in EvteNia
' ("Data Source=127.0.0.1;Initial Catalog=X;Integrated Security=SSPI;").
' A small TDS server for Mono's System.Data.SqlClient (shared/TDS-NOTES.md) that hands each
' statement to the local MariaDB, one MariaDB database per Initial Catalog, after the T-SQL
' rewriting in TSql.vb. A database named for the first time is created and given the destination
' schema (src/Database/Destination.sql). Sign-in is not checked.
'
' Run:  mono SqlServerStandIn.exe [port]      (stubs/start.sh builds and starts it)
' Environment: SQLSERVER_STANDIN_PORT (default 1433), SQLSERVER_STANDIN_MARIADB (MySqlConnector
' connection string, default root with an empty password on 127.0.0.1:3306),
' SQLSERVER_STANDIN_SCHEMA (schema file; default: src/Database/Destination.sql found above this
' program's folder), SQLSERVER_STANDIN_TRACE=1 (print every statement run).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports MySqlConnector

Public Module Program
    Public ReadOnly Trace As Boolean = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_TRACE") = "1"
    Private ReadOnly CreateLock As New Object()
    Private _mariaDb As String
    Private _schemaFile As String

    Sub Main(args As String())
        Dim port = If(args.Length > 0, args(0), If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_PORT"), "1433"))
        _mariaDb = If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_MARIADB"),
                      "Server=127.0.0.1;Port=3306;User ID=root;Password=;")
        _mariaDb &= ";GuidFormat=None;ConvertZeroDateTime=True;NoBackslashEscapes=True;Pooling=False" ' a pool per database would keep every ended session's connection open
        _schemaFile = If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_SCHEMA"), FindSchema())
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(port))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port & ", schema " & If(_schemaFile, "(none)"))
        Do
            Dim session As New Session(listener.AcceptTcpClient())
            Dim thread As New Thread(AddressOf session.Run) With {.IsBackground = True}
            thread.Start()
        Loop
    End Sub

    ''' <summary>src/Database/Destination.sql in the nearest folder above this program that has one.</summary>
    Private Function FindSchema() As String
        Dim folder = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While folder IsNot Nothing
            Dim candidate = Path.Combine(folder.FullName, "src", "Database", "Destination.sql")
            If File.Exists(candidate) Then Return candidate
            folder = folder.Parent
        End While
        Return Nothing
    End Function

    ''' <summary>Opens a MariaDB connection on the database (created with the schema if it does not
    ''' exist yet). T-SQL string literals take backslashes as they are, hence NO_BACKSLASH_ESCAPES.</summary>
    Public Function OpenDatabase(name As String) As MySqlConnection
        If name <> "" Then
            SyncLock CreateLock
                Using server = Connect("")
                    Dim check As New MySqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.SCHEMATA WHERE SCHEMA_NAME = @name", server)
                    check.Parameters.AddWithValue("@name", name)
                    If CLng(check.ExecuteScalar()) = 0 Then CreateDatabase(server, name)
                End Using
            End SyncLock
        End If
        Return Connect(name)
    End Function

    Private Function Connect(database As String) As MySqlConnection
        Dim builder As New MySqlConnectionStringBuilder(_mariaDb) With {.Database = database}
        Dim connection As New MySqlConnection(builder.ConnectionString)
        connection.Open()
        Using cmd As New MySqlCommand("SET SESSION sql_mode = CONCAT(@@sql_mode, ',NO_BACKSLASH_ESCAPES')", connection)
            cmd.ExecuteNonQuery()
        End Using
        Return connection
    End Function

    ''' <summary>Creates the database and runs the schema script, batch by batch (GO lines), through
    ''' the same rewriting as client statements. On failure the database is dropped again.</summary>
    Private Sub CreateDatabase(server As MySqlConnection, name As String)
        Dim quoted = "`" & name.Replace("`", "``") & "`"
        Console.WriteLine("creating database " & name)
        Using cmd As New MySqlCommand("CREATE DATABASE " & quoted & "; USE " & quoted, server)
            cmd.ExecuteNonQuery()
        End Using
        If _schemaFile Is Nothing Then Return
        Try
            For Each batch In TSql.Batches(File.ReadAllText(_schemaFile))
                For Each statement In TSql.ToMariaDb(batch)
                    Using cmd As New MySqlCommand(statement, server)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            Next
        Catch
            Using cmd As New MySqlCommand("DROP DATABASE " & quoted, server)
                cmd.ExecuteNonQuery()
            End Using
            Throw
        End Try
    End Sub
End Module
