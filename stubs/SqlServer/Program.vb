' Stand-in for SQL Server: a TDS listener for SqlClient that runs each statement on SQLite.
' Usage: SqlServerStandIn.exe --data FILE --login NAME --password PWD [--port 1433] [--schema FILE]
Imports System
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Mono.Data.Sqlite

Module Program
    Public DataFile As String = "brasavio.db"
    Public LoginName As String = ""
    Public LoginPassword As String = ""

    Function Main(args As String()) As Integer
        Dim port As Integer = 1433
        Dim schema As String = ""
        For i As Integer = 0 To args.Length - 2
            Select Case args(i)
                Case "--data" : DataFile = args(i + 1)
                Case "--login" : LoginName = args(i + 1)
                Case "--password" : LoginPassword = args(i + 1)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--schema" : schema = args(i + 1)
            End Select
        Next
        SqliteFunction.RegisterFunction(GetType(SqlServerCollation))
        SqliteFunction.RegisterFunction(GetType(SqlDateFunction))
        SqliteFunction.RegisterFunction(GetType(SqlDateTimeFunction))
        SqliteFunction.RegisterFunction(GetType(SqlNowFunction))
        Dim isNew As Boolean = Not File.Exists(DataFile)
        Using con As SqliteConnection = OpenData()
            Using cmd As New SqliteCommand("PRAGMA journal_mode=WAL", con)
                cmd.ExecuteNonQuery()
            End Using
            If isNew AndAlso schema <> "" Then
                For Each batch As String In Text.RegularExpressions.Regex.Split(File.ReadAllText(schema), "^\s*GO\s*$", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
                    For Each stmt As String In TSql.Translate(batch)
                        Using cmd As New SqliteCommand(stmt, con)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                Next
            End If
        End Using
        Dim listener As New TcpListener(IPAddress.IPv6Any, port)
        listener.Server.DualMode = True
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on port " & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    Public Function OpenData() As SqliteConnection
        ' Every session opens this one file, whatever database the client names at login, so all
        ' databases share one set of tables, unlike SQL Server, which keeps each database apart.
        Dim con As New SqliteConnection("Data Source=" & DataFile & ";Version=3;")
        con.Open()
        Using cmd As New SqliteCommand("PRAGMA busy_timeout=10000", con)
            cmd.ExecuteNonQuery()
        End Using
        Return con
    End Function
End Module
