' Stand-in for the product's file servers, which are not part of this tree. It serves one local folder
' over HTTP on 127.0.0.1 at the command URLs that NFS_UI's server list names: listSub, creDir, delDir,
' renameDir, creFile, updFile, deleteFile and downloadFile, each taking the server path in "path"
' ("/" is the served folder). Sign-in is not checked: sessionId and user are taken as they come.
' An answer is "OK", the listing XML or the file; a refusal is an HTTP error status with its reason as text.
Public Class FileServer
    Private ReadOnly m_root As String
    Private ReadOnly m_listener As New HttpListener

    Public Sub New(ByVal root As String, ByVal port As Integer)
        m_root = Path.GetFullPath(root).TrimEnd(Path.DirectorySeparatorChar)
        m_listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
    End Sub

    Public Sub Start()
        m_listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        m_listener.Close()
    End Sub

    Private Sub Serve()
        While m_listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = m_listener.GetContext()
            Catch ex As Exception
                Return ' stopped
            End Try
            Dim answer As String
            Try
                answer = Handle(ctx.Request, ctx.Response)
            Catch ex As Exception
                ctx.Response.StatusCode = If(TypeOf ex Is FileNotFoundException OrElse TypeOf ex Is DirectoryNotFoundException, 404,
                    If(TypeOf ex Is UnauthorizedAccessException, 403, If(TypeOf ex Is ArgumentException, 400, If(TypeOf ex Is IOException, 409, 500))))
                answer = ex.Message
            End Try
            Try
                If answer IsNot Nothing Then
                    Dim bytes = Text.Encoding.UTF8.GetBytes(answer)
                    ctx.Response.ContentType = "text/plain; charset=utf-8"
                    ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                End If
                ctx.Response.Close()
            Catch ex As Exception
                ' the client has gone
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Does one command. Returns the text to answer, or Nothing when the file was written to the response.
    ''' </summary>
    Private Function Handle(ByVal req As HttpListenerRequest, ByVal resp As HttpListenerResponse) As String
        Dim p = req.QueryString("path")
        Dim full = Resolve(p)
        Select Case req.Url.Segments.Last().ToLowerInvariant()
            Case "listsub"
                If Not Directory.Exists(full) Then Throw New DirectoryNotFoundException("no such folder: " & p)
                Return ListSub(full)
            Case "credir"
                If Directory.Exists(full) OrElse File.Exists(full) Then Throw New IOException("already exists: " & p)
                Directory.CreateDirectory(full)
            Case "deldir"
                If Not Directory.Exists(full) OrElse full = m_root Then Throw New DirectoryNotFoundException("no such folder: " & p)
                Directory.Delete(full, True)
            Case "renamedir"
                Dim newName = req.QueryString("newName")
                If String.IsNullOrEmpty(newName) OrElse newName.IndexOfAny("/\".ToCharArray()) >= 0 OrElse newName = ".." OrElse full = m_root Then
                    Throw New ArgumentException("cannot rename " & p & " to " & newName)
                End If
                Dim target = Path.Combine(Path.GetDirectoryName(full), newName)
                If Directory.Exists(target) OrElse File.Exists(target) Then Throw New IOException("already exists: " & newName)
                If Directory.Exists(full) Then
                    Directory.Move(full, target)
                ElseIf File.Exists(full) Then
                    File.Move(full, target)
                Else
                    Throw New FileNotFoundException("no such file or folder: " & p)
                End If
            Case "crefile"
                If Not Directory.Exists(Path.GetDirectoryName(full)) Then Throw New DirectoryNotFoundException("no such folder for: " & p)
                File.Create(full).Close()
            Case "updfile"
                If Not File.Exists(full) Then Throw New FileNotFoundException("no such file: " & p)
                Using f As New FileStream(full, FileMode.Append)
                    req.InputStream.CopyTo(f)
                End Using
            Case "deletefile"
                If Not File.Exists(full) Then Throw New FileNotFoundException("no such file: " & p)
                File.Delete(full)
            Case "downloadfile"
                If Not File.Exists(full) Then Throw New FileNotFoundException("no such file: " & p)
                Using f = File.OpenRead(full)
                    resp.ContentLength64 = f.Length
                    f.CopyTo(resp.OutputStream)
                End Using
                Return Nothing
            Case Else
                Throw New FileNotFoundException("no such command: " & req.Url.AbsolutePath)
        End Select
        Return "OK"
    End Function

    ''' <summary>
    ''' The local path of a server path; a path that leads out of the served folder is refused.
    ''' </summary>
    Private Function Resolve(ByVal p As String) As String
        Dim full = Path.GetFullPath(Path.Combine(m_root, If(p, "").TrimStart("/"c)))
        If full <> m_root AndAlso Not full.StartsWith(m_root & Path.DirectorySeparatorChar) Then
            Throw New UnauthorizedAccessException("outside the served folder: " & p)
        End If
        Return full.TrimEnd(Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' The folders, then the files, of a folder: name, server path, type (0 folder, 1 file), size in bytes and
    ''' the creation, access and write times as OLE Automation dates.
    ''' </summary>
    Private Function ListSub(ByVal full As String) As String
        Dim list As New XElement("files")
        Dim dir = full.Substring(m_root.Length).Replace(Path.DirectorySeparatorChar, "/"c).TrimEnd("/"c)
        For Each i In New DirectoryInfo(full).GetFileSystemInfos().OrderBy(Function(x) TypeOf x Is FileInfo).ThenBy(Function(x) x.Name, StringComparer.Ordinal)
            Dim isFile = TypeOf i Is FileInfo
            list.Add(<file name=<%= i.Name %> path=<%= dir & "/" & i.Name %> type=<%= If(isFile, "1", "0") %>
                         size=<%= If(isFile, CType(i, FileInfo).Length, 0) %> ctime=<%= i.CreationTime.ToOADate() %>
                         atime=<%= i.LastAccessTime.ToOADate() %> mtime=<%= i.LastWriteTime.ToOADate() %>/>)
        Next
        Return list.ToString()
    End Function
End Class
