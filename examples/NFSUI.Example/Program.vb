' The caller's part of NFS_UI.NFS_CUI: sign in, hand over two file servers, show the browser and print
' the record of what the user did. Start two file-server stand-ins (stubs/NFSServer) first, then:
'   NFSUI.Example [port1 port2 [close]]      (ports 8301 and 8302 when none are given; the servers are on 127.0.0.1)
' The window closes when the user closes it; with "close", where no one sits at the display (Xvfb), a timer closes
' it once it is up.
Module Program
    Sub Main(ByVal args As String())
        Dim ports = If(args.Length >= 2, args, {"8301", "8302"})
        Dim servers = <NFSServers>
                          <%= From i In Enumerable.Range(0, 2) Select
                              <Server name=<%= "server" & (i + 1) %> ip="127.0.0.1" port=<%= ports(i) %> path="/"
                                  creDir="creDir" delDir="delDir" renameDir="renameDir" creFile="creFile" updFile="updFile"
                                  deleteFile="deleteFile" downloadFile="downloadFile" listSub="listSub"/> %>
                      </NFSServers>
        Dim ui As New NFS_UI.NFS_CUI
        ui.LogIn("127.0.0.1", CShort(ports(0)), "example-session", "demo", "demo", "demo")
        ui.ServerListXML = servers.ToString()
        If args.Length = 3 AndAlso args(2) = "close" Then
            Dim timer As New Timer With {.Interval = 1000}
            AddHandler timer.Tick, Sub() Application.OpenForms(0).Close()
            timer.Start()
        End If
        Console.WriteLine(ui.Show())
    End Sub
End Module
