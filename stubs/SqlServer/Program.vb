' Stand-in for Microsoft SQL Server, which can't be had here. Start it as
'   mono SqlServer.exe <port> <user> <password> <database>
' and point CAP's Server setting at 127.0.0.1,<port>.
Module Program
    Sub Main(ByVal args As String())
        If args.Length < 4 Then
            Console.Error.WriteLine("usage: SqlServer.exe <port> <user> <password> <database>")
            Environment.Exit(2)
        End If
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & args(0))
        Dim server As New TdsServer(CInt(args(0)), args(1), args(2), args(3))
        server.Run()
    End Sub
End Module
