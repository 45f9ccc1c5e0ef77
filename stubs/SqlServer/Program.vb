' Stand-in for SQL Server, for EDKB04GUI's tests and tries on a machine without one. It listens on
' 127.0.0.1 (port 1433 unless the first argument says otherwise), speaks the part of TDS 7.4 that
' System.Data.SqlClient uses, and hands the SQL to SQLite in a database file (second argument,
' default edoka.db), created from db/edoka.sql (third argument) when the file is absent.
Module Program
    Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 1433)
        Dim database As New Database(If(args.Length > 1, args(1), "edoka.db"), If(args.Length > 2, args(2), Path.Combine("db", "edoka.sql")))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim session As New Session(listener.AcceptTcpClient(), database)
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub
End Module

''' <summary>
''' The SQLite database behind the stand-in. Text columns compare without regard to case, as with
''' SQL Server's default collation; SELECT TOP n becomes LIMIT n.
''' </summary>
Public Class Database
    Public ReadOnly Connection As SqliteConnection

    Public Sub New(ByVal file As String, ByVal schemaFile As String)
        Dim isNew As Boolean = Not IO.File.Exists(file)
        Connection = New SqliteConnection("Data Source=" & file)
        Connection.Open()
        If isNew Then
            Dim ddl As String = Regex.Replace(IO.File.ReadAllText(schemaFile), "\b(N?(VAR)?CHAR\(\d+\))", "$1 COLLATE NOCASE", RegexOptions.IgnoreCase)
            Using command As New SqliteCommand(ddl, Connection)
                command.ExecuteNonQuery()
            End Using
        End If
    End Sub

    Public Shared Function ToSqlite(ByVal sql As String) As String
        Return Regex.Replace(sql, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*?)[\s;]*$", "SELECT $2 LIMIT $1", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    End Function
End Class
