' Starts the file-server stand-in (see FileServer.vb): NFSServer <folder> <port>, listening on 127.0.0.1.
Module Program
    Sub Main(ByVal args As String())
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: NFSServer <folder> <port>")
            Environment.Exit(2)
        End If
        Directory.CreateDirectory(args(0))
        Dim server As New FileServer(args(0), CInt(args(1)))
        server.Start()
        Console.WriteLine("serving " & Path.GetFullPath(args(0)) & " on http://127.0.0.1:" & args(1) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
