' A stand-in for SQL Server, not SQL Server itself: a small TDS 7.4 listener that speaks as much of
' the protocol as Mono's SqlClient uses to call stored procedures (prelogin without encryption,
' login, RPC calls of a named procedure, result sets and errors) and hands every call on to MariaDB,
' which does the real work. Settings: the address to listen on (default 127.0.0.1:1433) and the
' MariaDB server (default 127.0.0.1:3306), as the first and second argument.
Module Program
    Sub Main(args As String())
        Dim listen As String() = If(args.Length > 0, args(0), "127.0.0.1:1433").Split(":"c)
        Dim mariadb As String() = If(args.Length > 1, args(1), "127.0.0.1:3306").Split(":"c)
        Dim listener As New TcpListener(IPAddress.Parse(listen(0)), CInt(listen(1)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on " & String.Join(":", listen))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, mariadb(0), CInt(mariadb(1)))
            Dim worker As New Threading.Thread(AddressOf session.Serve)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub
End Module
