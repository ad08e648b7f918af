' Stand-in for SQL Server: listens on 127.0.0.1 and speaks as much TDS 7.4 as the portal's clients
' need (PRELOGIN without encryption, LOGIN7 for any user, RPC calls and "EXEC name" batches).
' Usage: SqlServerStandIn.exe PORT SEEDFILE LOGFILE
Module Program

    Sub Main(ByVal args As String())
        Dim port As Integer = Integer.Parse(args(0))
        Database.Load(args(1), args(2))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Try
            Using client
                Dim session As New TdsSession(client.GetStream())
                session.Run()
            End Using
        Catch ex As IOException
            ' the client went away
        Catch ex As Exception
            Console.Error.WriteLine("SQL Server stand-in: " & ex.ToString())
        End Try
    End Sub

End Module
