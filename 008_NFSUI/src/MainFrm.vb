''' <summary>
''' The file-server browser that NFS_CUI shows: the servers of ServerListXML, the folder tree of the open
''' server and the file list of the open folder. Each operation is sent to the server's command URL (see
''' ServerObjectInfo) with the server path in "path"; each one done is written to OperationRecordXML.
''' </summary>
Class MainFrm
    ' Uploads go in pieces of this size: creFile makes the file empty, updFile appends each piece.
    Private Const CHUNK As Integer = 65536

    Private m_loginServer As String = ""
    Private m_loginPort As Short
    Private m_sessionId As String = ""
    Private m_user As String = ""
    Private m_immediatelyPath As String = ""
    Private m_server As ServerObjectInfo
    Private m_path As String
    Private m_opening As Boolean ' set while OpenFolder moves the server and tree selections itself
    Private m_lastError As String
    Private ReadOnly m_record As New XElement("OperationRecord")
    Friend ReadOnly LoadErrors As New List(Of LoadFileErrorInfo)

    ''' <summary>
    ''' The servers take the session id and user with each command; the password stays with the caller.
    ''' </summary>
    Public Sub LogIn(ByVal server As String, ByVal port As Short, ByVal sessionId As String, ByVal user As String, ByVal pwd As String)
        m_loginServer = server
        m_loginPort = port
        m_sessionId = sessionId
        m_user = user
    End Sub

    ''' <summary>
    ''' One child element per server, each attribute naming a field of ServerObjectInfo. A server without
    ''' ip or port is the login server. The root's ImmediatelyPath is the folder to open first.
    ''' </summary>
    Public WriteOnly Property ServerListXML() As String
        Set(ByVal value As String)
            Dim root = XElement.Parse(value)
            m_immediatelyPath = If(root.@ImmediatelyPath, "")
            lstServers.Items.Clear()
            For Each e In root.Elements()
                Dim server As New ServerObjectInfo
                For Each f In GetType(ServerObjectInfo).GetFields()
                    If e.Attribute(f.Name) IsNot Nothing Then f.SetValue(server, Convert.ChangeType(e.Attribute(f.Name).Value, f.FieldType))
                Next
                If String.IsNullOrEmpty(server.ip) Then server.ip = m_loginServer
                If server.port = 0 Then server.port = m_loginPort
                lstServers.Items.Add(server)
            Next
        End Set
    End Property

    Public ReadOnly Property OperationRecordXML() As String
        Get
            Return m_record.ToString()
        End Get
    End Property

    Private Sub MainFrm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If lstServers.Items.Count = 0 Then Return
        Dim server = lstServers.Items.Cast(Of ServerObjectInfo)().FirstOrDefault(Function(s) m_immediatelyPath <> "" AndAlso m_immediatelyPath.StartsWith(s.path))
        If server Is Nothing Then
            OpenFolder(lstServers.Items(0), lstServers.Items(0).path)
        Else
            OpenFolder(server, m_immediatelyPath)
        End If
    End Sub

    ''' <summary>
    ''' Lists a folder of a server into the file list and selects it in the server list and folder tree.
    ''' False, with the list empty and the error in the status bar, when the server refuses or does not answer.
    ''' </summary>
    Friend Function OpenFolder(ByVal server As ServerObjectInfo, ByVal path As String) As Boolean
        Dim files = ListSub(server, path)
        m_opening = True
        If server IsNot m_server Then
            tvFolders.Nodes.Clear()
            tvFolders.Nodes.Add(server.path, server.name)
            lstServers.SelectedItem = server
        End If
        m_server = server
        m_path = path
        Dim node = FolderNode(path)
        tvFolders.SelectedNode = node
        If files IsNot Nothing Then
            FillNode(node, files)
            node.Expand()
        End If
        m_opening = False
        lvFiles.Items.Clear()
        If files Is Nothing Then Return False
        lvFiles.Items.AddRange(files.Select(AddressOf ListItem).ToArray())
        ShowStatus(rmFunc("@ @: @ item(s)", server.name, path, files.Count))
        Return True
    End Function

    Friend Function MakeDir(ByVal name As String) As Boolean
        Return Done(Operate(operatorType.MK, m_server.creDir, JoinPath(m_path, name)))
    End Function

    Friend Function RenameItem(ByVal item As FileObjectInfo2, ByVal newName As String) As Boolean
        Return Done(Operate(If(item.type = "0", operatorType.RENAMEDIR, operatorType.RENAMEFILE), m_server.renameDir, item.path, newName))
    End Function

    Friend Function RemoveItems(ByVal items As IEnumerable(Of FileObjectInfo2)) As Boolean
        Dim ok = True
        For Each f In items
            ok = ok And If(f.type = "0", Operate(operatorType.RM, m_server.delDir, f.path), Operate(operatorType.DELFILE, m_server.deleteFile, f.path))
        Next
        Return Done(ok)
    End Function

    ''' <summary>
    ''' Uploads local files into the open folder. A file that fails is kept in LoadErrors.
    ''' </summary>
    Friend Function Upload(ByVal localFiles As IEnumerable(Of String)) As Boolean
        Dim watch = Stopwatch.StartNew()
        LoadErrors.Clear()
        For Each local In localFiles
            Dim info As New FileObjectInfo(1, local)
            Dim target = JoinPath(m_path, IO.Path.GetFileName(local))
            Dim sent As Long = 0
            Dim ok = Command(m_server, m_server.creFile, target) IsNot Nothing
            Using f = IO.File.OpenRead(local)
                Dim buf(CHUNK - 1) As Byte
                Dim n = f.Read(buf, 0, CHUNK)
                While ok AndAlso n > 0
                    ok = Command(m_server, m_server.updFile, target, "", buf.Take(n).ToArray()) IsNot Nothing
                    If ok Then sent += n
                    n = f.Read(buf, 0, CHUNK)
                End While
            End Using
            If ok Then
                Record(operatorType.UPLOAD, target)
            Else
                LoadErrors.Add(New LoadFileErrorInfo(1, local, m_lastError, If(info.Size = 0, 0, sent * 100 / info.Size)))
            End If
        Next
        Return Transferred("uploaded", localFiles.Count(), watch)
    End Function

    ''' <summary>
    ''' Downloads the files at the tasks' indexes in the file list into the user's download folder, opening
    ''' those whose task says so. A file that fails is kept in LoadErrors.
    ''' </summary>
    Friend Function Download(ByVal tasks As IEnumerable(Of DOWNLOADFILE_TASK)) As Boolean
        Dim watch = Stopwatch.StartNew()
        LoadErrors.Clear()
        IO.Directory.CreateDirectory(g_oClnSettings.DownloadPath)
        For Each t In tasks
            Dim f As FileObjectInfo2 = lvFiles.Items(t.index).Tag
            Dim local = IO.Path.Combine(g_oClnSettings.DownloadPath, f.name)
            If Command(m_server, m_server.downloadFile, f.path, saveTo:=local) Is Nothing Then
                LoadErrors.Add(New LoadFileErrorInfo(0, f.path, m_lastError, 0))
                Continue For
            End If
            Record(operatorType.DOWNLOAD, f.path, local)
            If t.OpenFile AndAlso Not OpenFileWithDefaultApp(local) Then LoadErrors.Add(New LoadFileErrorInfo(0, local, "no application opens it", 100))
        Next
        Return Transferred("downloaded", tasks.Count(), watch)
    End Function

    ''' <summary>
    ''' Sorts the file list by a column (0 name, 1 size, 2 date): ascending first, then each call turns it.
    ''' </summary>
    Friend Sub SortBy(ByVal column As Integer)
        lvFiles.Columns(column).Tag = Not CBool(lvFiles.Columns(column).Tag)
        lvFiles.ListViewItemSorter = New ListViewItemComparer(column)
        lvFiles.Sort()
    End Sub

    Private Function ListSub(ByVal server As ServerObjectInfo, ByVal path As String) As List(Of FileObjectInfo2)
        Dim answer = Command(server, server.listSub, path)
        If answer Is Nothing Then Return Nothing
        Return XElement.Parse(answer).Elements().Select(Function(e) New FileObjectInfo2 With {.server = server, .name = e.@name, .path = e.@path,
            .type = e.@type, .size = e.@size, .ctime = e.@ctime, .atime = e.@atime, .mtime = e.@mtime}).ToList()
    End Function

    ''' <summary>
    ''' Sends one command to a server: with data it is posted, with saveTo the answer goes to that file.
    ''' Returns the answer, or Nothing with the error in the status bar and in m_lastError.
    ''' </summary>
    Private Function Command(ByVal server As ServerObjectInfo, ByVal cmd As String, ByVal path As String, Optional ByVal query As String = "",
                             Optional ByVal data As Byte() = Nothing, Optional ByVal saveTo As String = Nothing) As String
        Try
            Using wc As New Net.WebClient With {.Encoding = System.Text.Encoding.UTF8}
                Dim url = "http://" & server.ip & ":" & server.port & "/" & cmd.TrimStart("/"c) & "?path=" & Uri.EscapeDataString(path) &
                    "&sessionId=" & Uri.EscapeDataString(m_sessionId) & "&user=" & Uri.EscapeDataString(m_user) & query
                If saveTo IsNot Nothing Then
                    wc.DownloadFile(url, saveTo)
                    Return ""
                End If
                If data Is Nothing Then Return wc.DownloadString(url)
                Return wc.Encoding.GetString(wc.UploadData(url, data))
            End Using
        Catch ex As Exception
            m_lastError = ex.Message
            Dim answer = TryCast(TryCast(ex, Net.WebException)?.Response, Net.HttpWebResponse)
            If answer IsNot Nothing Then
                Using r As New IO.StreamReader(answer.GetResponseStream())
                    m_lastError = r.ReadToEnd()
                End Using
            End If
            ShowStatus(rmFunc("@ @ @: @", server.name, cmd, path, m_lastError), True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs a command on a path of the open server and records it when the server has done it.
    ''' </summary>
    Private Function Operate(ByVal op As operatorType, ByVal cmd As String, ByVal path As String, Optional ByVal newName As String = "") As Boolean
        If Command(m_server, cmd, path, If(newName = "", "", "&newName=" & Uri.EscapeDataString(newName))) Is Nothing Then Return False
        Record(op, path, If(newName = "", "", JoinPath(path.Substring(0, path.LastIndexOf("/"c)), newName)))
        Return True
    End Function

    Private Sub Record(ByVal op As operatorType, ByVal path As String, Optional ByVal newPath As String = "")
        m_record.Add(<Operation type=<%= op.ToString() %> server=<%= m_server.name %> path=<%= path %> newPath=<%= newPath %> time=<%= Now.ToString("s") %>/>)
    End Sub

    ''' <summary>
    ''' Lists the open folder again after an operation; the status bar keeps the error of one that failed.
    ''' </summary>
    Private Function Done(ByVal ok As Boolean) As Boolean
        Dim err = lblStatus.Text
        OpenFolder(m_server, m_path)
        If Not ok Then ShowStatus(err, True)
        Return ok
    End Function

    Private Function Transferred(ByVal what As String, ByVal count As Integer, ByVal watch As Stopwatch) As Boolean
        Done(True)
        If LoadErrors.Count = 0 Then
            ShowStatus(rmFunc("@ @ file(s) in @", what, count, GetFormatTime(CLng(watch.Elapsed.TotalSeconds))))
            Return True
        End If
        Dim last = LoadErrors.Last()
        ShowStatus(rmFunc("@ of @ failed at @%: @", last.OperationType, last.SourceFilePath, last.CompletePercent.Trim(), last.ErrorDesc), True)
        Return False
    End Function

    Private Sub ShowStatus(ByVal text As String, Optional ByVal isError As Boolean = False)
        lblStatus.Text = text
        lblStatus.ForeColor = If(isError, Color.Firebrick, SystemColors.ControlText)
    End Sub

    Private Function ListItem(ByVal f As FileObjectInfo2) As ListViewItem
        Dim item As New ListViewItem(f.name) With {.Tag = f}
        ' The size column keeps the byte count in its Tag for ListViewItemComparer.
        item.SubItems.Add(f.GetSize).Tag = CLng(f.size)
        item.SubItems.Add(f.GetLastModifyTime)
        Return item
    End Function

    ''' <summary>
    ''' The tree node of a folder of the open server, added on the way where the tree has not listed it.
    ''' </summary>
    Private Function FolderNode(ByVal path As String) As TreeNode
        Dim node = tvFolders.Nodes(0)
        For Each part In path.Substring(Math.Min(node.Name.Length, path.Length)).Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim key = JoinPath(node.Name, part)
            node = If(node.Nodes(key), node.Nodes.Add(key, part))
        Next
        Return node
    End Function

    ''' <summary>
    ''' Puts the subfolders among files under a node, each with a blank child so that it can be expanded.
    ''' </summary>
    Private Sub FillNode(ByVal node As TreeNode, ByVal files As List(Of FileObjectInfo2))
        node.Nodes.Clear()
        For Each f In files.Where(Function(x) x.type = "0")
            node.Nodes.Add(f.path, f.name).Nodes.Add("")
        Next
    End Sub

    Private Shared Function JoinPath(ByVal folder As String, ByVal name As String) As String
        Return folder.TrimEnd("/"c) & "/" & name
    End Function

    Private Function SelectedFiles() As List(Of FileObjectInfo2)
        Return lvFiles.SelectedItems.Cast(Of ListViewItem)().Select(Function(i) CType(i.Tag, FileObjectInfo2)).ToList()
    End Function

#Region "controls"
    Private Sub lstServers_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstServers.SelectedIndexChanged
        If Not m_opening AndAlso lstServers.SelectedItem IsNot Nothing Then OpenFolder(lstServers.SelectedItem, lstServers.SelectedItem.path)
    End Sub

    Private Sub tvFolders_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvFolders.AfterSelect
        If Not m_opening Then OpenFolder(m_server, e.Node.Name)
    End Sub

    Private Sub tvFolders_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tvFolders.BeforeExpand
        If e.Node.Nodes.Count <> 1 OrElse e.Node.Nodes(0).Name <> "" Then Return
        Dim files = ListSub(m_server, e.Node.Name)
        If files Is Nothing Then e.Cancel = True Else FillNode(e.Node, files)
    End Sub

    Private Sub tvFolders_AfterExpandOrCollapse(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvFolders.AfterExpand, tvFolders.AfterCollapse
        e.Node.ImageIndex = If(e.Node.IsExpanded, 1, 0)
        e.Node.SelectedImageIndex = e.Node.ImageIndex
    End Sub

    Private Sub lvFiles_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lvFiles.ColumnClick
        SortBy(e.Column)
    End Sub

    Private Sub lvFiles_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles lvFiles.AfterLabelEdit
        If String.IsNullOrEmpty(e.Label) Then Return
        ' The list is filled again once the server has renamed it, after the edit has closed.
        e.CancelEdit = True
        Dim item As FileObjectInfo2 = lvFiles.Items(e.Item).Tag
        Dim newName = e.Label
        BeginInvoke(New Action(Sub() RenameItem(item, newName)))
    End Sub

    Private Sub Open_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpen.Click, lvFiles.DoubleClick
        If lvFiles.SelectedItems.Count = 0 Then Return
        Dim item As FileObjectInfo2 = lvFiles.SelectedItems(0).Tag
        If item.type = "0" Then
            OpenFolder(m_server, item.path)
        Else
            Download({New DOWNLOADFILE_TASK(lvFiles.SelectedIndices(0), True)})
        End If
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRefresh.Click
        If m_server IsNot Nothing Then OpenFolder(m_server, m_path)
    End Sub

    Private Sub btnNewDir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNewDir.Click
        Dim name = InputBox("Name of the new folder:", Text, "New folder")
        If name <> "" Then MakeDir(name)
    End Sub

    Private Sub btnRename_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRename.Click
        If lvFiles.SelectedItems.Count > 0 Then lvFiles.SelectedItems(0).BeginEdit()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        If lvFiles.SelectedItems.Count > 0 AndAlso MsgBox("Delete the selected item(s) from the server?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Text) = MsgBoxResult.Yes Then
            RemoveItems(SelectedFiles())
        End If
    End Sub

    Private Sub btnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpload.Click
        Using dlg As New OpenFileDialog With {.Multiselect = True}
            If dlg.ShowDialog(Me) = DialogResult.OK Then Upload(dlg.FileNames)
        End Using
    End Sub

    Private Sub btnDownload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDownload.Click
        Download(lvFiles.SelectedIndices.Cast(Of Integer)().Where(Function(i) lvFiles.Items(i).Tag.type <> "0").Select(Function(i) New DOWNLOADFILE_TASK(i, False)).ToList())
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
#End Region
End Class
