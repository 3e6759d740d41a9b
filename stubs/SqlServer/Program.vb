' Stand-in for SQL Server: a small TDS server on 127.0.0.1 that keeps its data in a SQLite file, so the
' upgrade page's SqlClient code has a database on a machine where SQL Server can't be had.
' Usage: SqlServer.exe PORT DBFILE SCHEMA.sql [SEED.sql]
Module Program

    Public DbFile As String

    Sub Main(ByVal args As String())
        DbFile = args(1)
        Using db As SqliteConnection = OpenDb()
            If CLng(Exec(db, "SELECT count(*) FROM sqlite_master WHERE type = 'table'")) = 0 Then
                Using tx As SqliteTransaction = db.BeginTransaction()
                    RunScript(db, args(2))
                    If args.Length > 3 Then RunScript(db, args(3))
                    tx.Commit()
                End Using
            End If
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:" & args(0))
        Do
            Dim connection As New TdsConnection(listener.AcceptTcpClient())
            Dim thread As New Thread(AddressOf connection.Run)
            thread.IsBackground = True
            thread.Start()
        Loop
    End Sub

    ' A new connection to the SQLite file; other processes may write it too, so wait on their locks.
    Public Function OpenDb() As SqliteConnection
        Dim db As New SqliteConnection("Data Source=" & DbFile)
        db.Open()
        Exec(db, "PRAGMA busy_timeout = 10000")
        Return db
    End Function

    Private Sub RunScript(ByVal db As SqliteConnection, ByVal path As String)
        For Each statement As String In SqlText.Split(File.ReadAllText(path))
            Exec(db, SqlText.Translate(statement))
        Next
    End Sub

    Private Function Exec(ByVal db As SqliteConnection, ByVal sql As String) As Object
        Using command As New SqliteCommand(sql, db)
            Return command.ExecuteScalar()
        End Using
    End Function

End Module
