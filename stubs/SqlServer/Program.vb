' The stand-in for SQL Server (stubs/SqlServer), not the real server: it listens for TDS on 127.0.0.1
' and hands every statement to PostgreSQL.
' Usage: SqlServer [--port 1433] [--postgres <Npgsql connection string>] [T-SQL files to run first...]
Module Program
    Public PostgresConnection As String = "Host=/tmp;Username=postgres"

    Function Main(args As String()) As Integer
        Dim port = 1433
        Dim files As New List(Of String)
        Dim i = 0
        While i < args.Length
            Select Case args(i)
                Case "--port"
                    i += 1
                    port = CInt(args(i))
                Case "--postgres"
                    i += 1
                    PostgresConnection = args(i)
                Case Else
                    files.Add(args(i))
            End Select
            i += 1
        End While

        Using conn As New NpgsqlConnection(PostgresConnection)
            conn.Open()
            TSql.Prepare(conn)
            For Each file In files
                For Each batch In TSql.Batches(IO.File.ReadAllText(file))
                    TSql.Execute(conn, batch, New Dictionary(Of String, Object)).Dispose()
                Next
            Next
        End Using

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & port)
        Do
            Dim session As New TdsSession(listener.AcceptTcpClient().GetStream())
            Call New Thread(AddressOf session.Serve) With {.IsBackground = True}.Start()
        Loop
    End Function
End Module
