' Drives MainFrm's own operations against file-server stand-ins (stubs/NFSServer) on 127.0.0.1.
Public Class MainFrmTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temp folder named with a new GUID. Served roots, local files
    ''' and downloads all live under it, and Dispose deletes it in one go.
    ''' </summary>
    Private ReadOnly m_temp As String = Path.Combine(Path.GetTempPath(), "nfsui-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Every server started by Serve is kept here so that Dispose can stop each one.
    ''' </summary>
    Private ReadOnly m_servers As New List(Of NFSServer.FileServer)
    ''' <summary>
    ''' One Server element per server, in the order added. The tests rely on lstServers keeping this
    ''' order, so item 0 is the first server served.
    ''' </summary>
    Private ReadOnly m_entries As New List(Of String)

    ''' <summary>Starts a stand-in serving a new folder, adds it to the server list and returns the folder.</summary>
    Private Function Serve(ByVal name As String) As String
        ' The root is created before the server starts, so the server has a folder to serve, and
        ' it is returned so tests can place files in it.
        Dim root = Path.Combine(m_temp, name)
        Directory.CreateDirectory(root)
        Dim port = FreePort()
        Dim server As New NFSServer.FileServer(root, port)
        server.Start()
        m_servers.Add(server)
        ' The entry uses the same port the server was started on, which ties the list item to this
        ' server.
        m_entries.Add(Entry(name, port))
        Return root
    End Function

    ''' <summary>
    ''' Each operation attribute is set to its own name. Status messages bracket the server name and
    ''' the operation, as in "[one] [creDir] [/d1]".
    ''' </summary>
    Private Shared Function Entry(ByVal name As String, ByVal port As Integer) As String
        Return $"<Server name=""{name}"" ip=""127.0.0.1"" port=""{port}"" path=""/"" creDir=""creDir"" delDir=""delDir"" renameDir=""renameDir"" " &
            "creFile=""creFile"" updFile=""updFile"" deleteFile=""deleteFile"" downloadFile=""downloadFile"" listSub=""listSub""/>"
    End Function

    ' ServerObjectInfo keeps the port in a Short.
    Private Shared Function FreePort() As Integer
        ' Random candidates fall in 20000–31999, below 32767, so they fit a Short. The first port
        ' a loopback TcpListener can bind is returned; a port in use throws SocketException and
        ' the loop draws again.
        Dim rnd As New Random()
        Do
            Dim port = rnd.Next(20000, 32000)
            Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, port)
            Try
                probe.Start()
                probe.Stop()
                Return port
            Catch ex As Net.Sockets.SocketException
            End Try
        Loop
    End Function

    Private Function ServerList() As String
        ' With no entries this still yields a valid, empty NFSServers element.
        Return "<NFSServers>" & String.Concat(m_entries) & "</NFSServers>"
    End Function

    ''' <summary>A MainFrm signed in with the server list, open at the top of the first server.</summary>
    Private Function Opened() As MainFrm
        Dim frm As New MainFrm
        frm.LogIn("127.0.0.1", 0, "session1", "tester", "secret")
        frm.ServerListXML = ServerList()
        ' The global settings point downloads at m_temp/downloads, where the download tests read
        ' files back.
        g_oClnSettings = New NFSClnSettings("tester") With {.DownloadPath = Path.Combine(m_temp, "downloads")}
        ' This opens the root of the first server, so every test starts with that server's top
        ' folder in lvFiles.
        frm.OpenFolder(frm.lstServers.Items(0), "/")
        Return frm
    End Function

    Private Shared Function Names(ByVal frm As MainFrm) As String()
        ' Row texts are read in the list's current order, so the sort tests see the result of
        ' SortBy.
        Return frm.lvFiles.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    Private Shared Function Item(ByVal frm As MainFrm, ByVal name As String) As FileObjectInfo2
        ' Single throws unless exactly one row has that text. The row's Tag is the item that
        ' RenameItem and RemoveItems take.
        Return frm.lvFiles.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = name).Tag
    End Function

    Private Shared Function Record(ByVal xml As String) As String()
        ' Each record element becomes "type path"; for example, type MK with path /d1 gives "MK
        ' /d1".
        Return XElement.Parse(xml).Elements().Select(Function(e) e.@type & " " & e.@path).ToArray()
    End Function

    <Fact>
    Public Sub ListsTheServersAndBrowsesTheirFolders()
        Dim one = Serve("one")
        Dim two = Serve("two")
        Directory.CreateDirectory(Path.Combine(one, "sub", "deep"))
        File.WriteAllText(Path.Combine(one, "a.txt"), "a")
        File.WriteAllText(Path.Combine(two, "b.txt"), "b")
        Dim frm = Opened()
        Assert.Equal({"one", "two"}, frm.lstServers.Items.Cast(Of Object)().Select(Function(s) s.ToString()))
        ' The folder is listed before the file, and only the direct child "sub" shows, not "deep".
        Assert.Equal({"sub", "a.txt"}, Names(frm))
        Assert.True(frm.OpenFolder(frm.lstServers.Items(0), "/sub"))
        Assert.Equal({"deep"}, Names(frm))
        ' The tree node selected after browsing is the one whose Name is the opened path.
        Assert.Equal("/sub", frm.tvFolders.SelectedNode.Name)
        Assert.True(frm.OpenFolder(frm.lstServers.Items(1), "/"))
        Assert.Equal({"b.txt"}, Names(frm))
    End Sub

    <Fact>
    Public Sub MakesRenamesAndRemovesAFolder()
        Dim root = Serve("one")
        Dim frm = Opened()
        Assert.True(frm.MakeDir("d1"))
        Assert.True(Directory.Exists(Path.Combine(root, "d1")))
        Assert.True(frm.RenameItem(Item(frm, "d1"), "d2"))
        Assert.Equal({Path.Combine(root, "d2")}, Directory.GetDirectories(root))
        Assert.True(frm.RemoveItems({Item(frm, "d2")}))
        Assert.Empty(Directory.GetDirectories(root))
        ' The rename is recorded under the old path /d1, and the removal under the new one, /d2.
        Assert.Equal({"MK /d1", "RENAMEDIR /d1", "RM /d2"}, Record(frm.OperationRecordXML))
    End Sub

    <Fact>
    Public Sub UploadsDownloadsRenamesAndDeletesAFile()
        Dim root = Serve("one")
        Dim frm = Opened()
        Dim local = Path.Combine(m_temp, "big.bin")
        ' A VB array bound is the top index, so this holds 150001 bytes. Seed 1 makes the content
        ' the same on every run.
        Dim bytes(150000) As Byte ' more than two upload pieces
        Call New Random(1).NextBytes(bytes)
        File.WriteAllBytes(local, bytes)
        Assert.True(frm.Upload({local}))
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(root, "big.bin")))
        ' With False the file is only saved; the desktop test passes True so it is also opened.
        Assert.True(frm.Download({New DOWNLOADFILE_TASK(0, False)}))
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(m_temp, "downloads", "big.bin")))
        Assert.True(frm.RenameItem(Item(frm, "big.bin"), "b2.bin"))
        Assert.Equal({"b2.bin"}, Names(frm))
        Assert.True(frm.RemoveItems({Item(frm, "b2.bin")}))
        Assert.Empty(Directory.GetFiles(root))
        Assert.Equal({"UPLOAD /big.bin", "DOWNLOAD /big.bin", "RENAMEFILE /big.bin", "DELFILE /b2.bin"}, Record(frm.OperationRecordXML))
    End Sub

    <Fact>
    Public Sub SortsTheFileListByNameSizeAndDate()
        Dim root = Serve("one")
        ' All three show as "1 KB", so only the byte counts can order them by size.
        For Each f In {("b.txt", 300, 1), ("c.txt", 100, 2), ("a.txt", 200, 3)}
            ' New Byte(n - 1) {} has exactly n bytes, giving 300, 100 and 200.
            File.WriteAllBytes(Path.Combine(root, f.Item1), New Byte(f.Item2 - 1) {})
            File.SetLastWriteTime(Path.Combine(root, f.Item1), New DateTime(2020, 1, f.Item3, 10, 0, 0))
        Next
        Dim frm = Opened()
        frm.Show() ' the list view sorts once it has its window
        frm.SortBy(0)
        ' Column 0 sorts by name, ascending.
        Assert.Equal({"a.txt", "b.txt", "c.txt"}, Names(frm))
        frm.SortBy(1)
        ' Column 1 sorts by byte count: 100, 200, 300.
        Assert.Equal({"c.txt", "a.txt", "b.txt"}, Names(frm))
        frm.SortBy(1)
        ' Choosing the same column again reverses the order: 300, 200, 100.
        Assert.Equal({"b.txt", "a.txt", "c.txt"}, Names(frm))
        frm.SortBy(2)
        ' Column 2 sorts by date: Jan 1, 2, 3.
        Assert.Equal({"b.txt", "c.txt", "a.txt"}, Names(frm))
    End Sub

    <Fact>
    Public Sub OpensADownloadedFileWithTheDesktopsApplication()
        File.WriteAllText(Path.Combine(Serve("one"), "a.txt"), "a")
        ' A stand-in xdg-open that notes the file it was asked to open.
        Dim bin = Path.Combine(m_temp, "bin")
        Dim noted = Path.Combine(m_temp, "noted.txt")
        Directory.CreateDirectory(bin)
        ' The script writes its first argument into noted, so the test can see which path it was
        ' given.
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & noted & """" & vbLf)
        ' A file written by File.WriteAllText is not executable, so without chmod the fake could
        ' not run from PATH.
        Process.Start("chmod", "+x """ & Path.Combine(bin, "xdg-open") & """").WaitForExit()
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        ' The fake's folder goes first so it wins over any system xdg-open. The ":" separator ties
        ' this test to Unix.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & oldPath)
        Try
            Dim frm = Opened()
            Assert.True(frm.Download({New DOWNLOADFILE_TASK(0, True)}))
            Dim waited = Stopwatch.StartNew()
            ' The opener runs as its own process, so the test polls for up to 10 seconds instead
            ' of reading the note at once.
            While Not File.Exists(noted) AndAlso waited.ElapsedMilliseconds < 10000
                Threading.Thread.Sleep(50)
            End While
            ' Trim drops the newline that echo adds.
            Assert.Equal(Path.Combine(m_temp, "downloads", "a.txt"), File.ReadAllText(noted).Trim())
        Finally
            ' PATH is restored even when an assert fails, so later tests do not find the fake.
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
    End Sub

    <Fact>
    Public Sub ShowReturnsTheRecordOfWhatWasDone()
        Dim root = Serve("one")
        Directory.CreateDirectory(Path.Combine(root, "sub"))
        Dim cui As New NFS_CUI
        cui.LogIn("127.0.0.1", 0, "session1", "tester", "secret", "tester")
        cui.ServerListXML = ServerList()
        ' The user's part, once the dialog is up: a new folder where it opened, then Close.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim frm = Application.OpenForms.OfType(Of MainFrm)().FirstOrDefault(Function(f) f.Modal)
                                   If frm Is Nothing Then Return
                                   ' The timer stops first so that a later tick cannot act a
                                   ' second time.
                                   timer.Stop()
                                   frm.MakeDir("made")
                                   frm.Close()
                               End Sub
        timer.Start()
        ' Show("/sub") opens at /sub, so "made" lands there, and its return value is the operation
        ' record.
        Assert.Equal({"MK /sub/made"}, Record(cui.Show("/sub")))
        Assert.True(Directory.Exists(Path.Combine(root, "sub", "made")))
    End Sub

    <Fact>
    Public Sub AServerThatDoesNotAnswerShowsItsErrorAndTransfersFail()
        ' The port was free when checked and nothing is started on it, so every request to "dead"
        ' fails.
        m_entries.Add(Entry("dead", FreePort()))
        Dim local = Path.Combine(m_temp, "x.txt")
        ' No Serve call runs here, so the temp folder has to be made by hand.
        Directory.CreateDirectory(m_temp)
        File.WriteAllText(local, "x")
        Dim frm = Opened()
        ' Only the prefix is fixed; the error text after the last "[" comes from the failed
        ' connection.
        Assert.StartsWith("[dead] [listSub] [/]: [", frm.lblStatus.Text)
        Assert.Empty(frm.lvFiles.Items)
        Assert.False(frm.Upload({local}))
        ' The failed upload is listed with its source path, and nothing reaches the record.
        Assert.Equal(local, frm.LoadErrors.Single().SourceFilePath)
        Assert.Empty(Record(frm.OperationRecordXML))
    End Sub

    <Fact>
    Public Sub AnOperationTheServerRefusesShowsItsReasonAndIsNotRecorded()
        Directory.CreateDirectory(Path.Combine(Serve("one"), "d1"))
        Dim frm = Opened()
        Assert.False(frm.MakeDir("d1"))
        ' The server's refusal text appears as the last bracket of the status.
        Assert.Equal("[one] [creDir] [/d1]: [already exists: /d1]", frm.lblStatus.Text)
        Assert.Empty(Record(frm.OperationRecordXML))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every server is stopped before its folders are deleted. The Exists check keeps Delete
        ' from throwing if the folder was never made.
        m_servers.ForEach(Sub(s) s.Stop())
        If Directory.Exists(m_temp) Then Directory.Delete(m_temp, True)
    End Sub
End Class
