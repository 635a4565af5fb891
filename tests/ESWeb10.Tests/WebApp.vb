Imports System.IO
Imports System.Net
Imports Mono.Data.Sqlite

''' <summary>
''' The web application on 127.0.0.1:WEB_PORT (started by run-web.sh when nothing answers), and its
''' engine store, where the set-up sets the paid edition.
''' </summary>
Public Class WebApp
    Implements IDisposable

    Public ReadOnly Root As String
    Public ReadOnly BaseUrl As String
    Private ReadOnly m_port As String
    Private ReadOnly m_started As Boolean

    Public Sub New()
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(d.FullName, "003_ESWeb10ESWeb10", "run-web.sh"))
            d = d.Parent
        Loop
        Root = Path.Combine(d.FullName, "003_ESWeb10ESWeb10")
        m_port = If(Environment.GetEnvironmentVariable("WEB_PORT"), "8080")
        BaseUrl = "http://127.0.0.1:" & m_port & "/"
        If Not Answers() Then
            RunScript("")
            m_started = True
        End If
        Call New Browser(Me).Get("index.aspx") ' the first request creates the store
        Store("UPDATE es_home SET edition = 2, licUsers = -1, pwdDays = 0")
    End Sub

    Private Function Answers() As Boolean
        Try
            Using c As New HttpClient With {.Timeout = TimeSpan.FromSeconds(120)}
                Return CInt(c.GetAsync(BaseUrl & "index.aspx").Result.StatusCode) < 502
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub RunScript(arg As String)
        Dim psi As New ProcessStartInfo("bash", Path.Combine(Root, "run-web.sh") & " " & arg) With {.UseShellExecute = False}
        psi.EnvironmentVariables("WEB_PORT") = m_port
        Using p = Process.Start(psi)
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("run-web.sh failed")
        End Using
    End Sub

    ''' <summary>Runs SQL on the engine stand-in's store; returns the first value.</summary>
    Public Function Store(sql As String, ParamArray args() As Object) As Object
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(Root, "web", "App_Data", "engine", "es.db"))
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, args(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>A browser signed in as the administrator, on the frameset.</summary>
    Public Function Admin() As Browser
        Dim b As New Browser(Me)
        b.SignIn("admin", "admin")
        b.Get("main/frameset.aspx")
        Return b
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_started Then RunScript("stop")
    End Sub
End Class

<CollectionDefinition("web")>
Public Class WebCollection
    Implements ICollectionFixture(Of WebApp)
End Class

''' <summary>One browser: its cookies, and the hidden fields of Web Forms pages.</summary>
Partial Public Class Browser
    Private ReadOnly m_app As WebApp
    Private ReadOnly m_client As HttpClient

    Public Sub New(app As WebApp, Optional userAgent As String = Nothing)
        m_app = app
        m_client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = True})
        If userAgent IsNot Nothing Then m_client.DefaultRequestHeaders.TryAddWithoutValidation("User-Agent", userAgent)
    End Sub

    Public Function [Get](url As String, Optional referer As String = Nothing) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, m_app.BaseUrl & url), referer)
    End Function

    Public Function Post(url As String, fields As Dictionary(Of String, String), Optional referer As String = Nothing, Optional xhId As String = Nothing) As String
        Dim req As New HttpRequestMessage(HttpMethod.Post, m_app.BaseUrl & url) With {.Content = New FormUrlEncodedContent(fields)}
        If xhId IsNot Nothing Then req.Headers.Add("xh-id", xhId)
        Return Send(req, referer)
    End Function

    ''' <summary>Posts a Web Forms page back: its hidden fields plus the given ones.</summary>
    Public Function PostBack(url As String, fields As Dictionary(Of String, String)) As String
        Dim f = HiddenFields([Get](url))
        For Each kv In fields
            f(kv.Key) = kv.Value
        Next
        Return Post(url, f)
    End Function

    Private Function Send(req As HttpRequestMessage, referer As String) As String
        If referer IsNot Nothing Then req.Headers.Referrer = New Uri(referer)
        Dim body0 As Byte() = If(req.Content Is Nothing, Nothing, req.Content.ReadAsByteArrayAsync().Result)
        Dim r = m_client.SendAsync(req).Result
        ' mono-fastcgi-server4 now and then loses a response when a page closes it (Response.Close) or aborts its thread
        ' (nginx: "unexpected FastCGI record", 502, and then and again no answer, 504): the host's fault, not the page's;
        ' the request is sent again, twice at the most.
        For attempt = 1 To 2
            If r.StatusCode <> HttpStatusCode.BadGateway AndAlso r.StatusCode <> HttpStatusCode.GatewayTimeout Then Exit For
            Dim again As New HttpRequestMessage(req.Method, req.RequestUri)
            For Each h In req.Headers
                again.Headers.TryAddWithoutValidation(h.Key, h.Value)
            Next
            If body0 IsNot Nothing Then
                again.Content = New ByteArrayContent(body0)
                For Each h In req.Content.Headers
                    again.Content.Headers.TryAddWithoutValidation(h.Key, h.Value)
                Next
            End If
            r = m_client.SendAsync(again).Result
        Next
        LastHeaders = r.Headers
        Dim body = r.Content.ReadAsStringAsync().Result
        If CInt(r.StatusCode) >= 500 Then Throw New HttpRequestException(CInt(r.StatusCode) & ": " & body)
        Return body
    End Function

    Public LastHeaders As Net.Http.Headers.HttpResponseHeaders

    ''' <summary>The key (kk) of the book that a form page holds.</summary>
    Public Shared Function BookKey(form As String) As String
        Return Regex.Match(form, "popupTree\.aspx\?k=(\w+)").Groups(1).Value
    End Function

    Public Shared Function HiddenFields(html As String) As Dictionary(Of String, String)
        Dim f As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(html, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            f(m.Groups(1).Value) = Web.HttpUtility.HtmlDecode(m.Groups(2).Value)
        Next
        Return f
    End Function

    ''' <summary>The text of the page's status label.</summary>
    Public Shared Function Status(html As String) As String
        Return Regex.Match(html, "id=""lblStatus""[^>]*>([^<]*)<").Groups(1).Value
    End Function

    ''' <summary>Signs in on index.aspx; returns the page that answers.</summary>
    Public Function SignIn(user As String, pwd As String, Optional byReplacer As Boolean = False) As String
        Dim f As New Dictionary(Of String, String) From {
            {"txtServerName", "127.0.0.1"}, {"txtDB", "demo"}, {"txtUid", user}, {"txtPwd", pwd}, {"btnSubmit", "登录"}}
        If byReplacer Then f("chkWorkByReplacer") = "on"
        Return PostBack("index.aspx", f)
    End Function

    ''' <summary>Requests a new account on main/userreqN.aspx; returns its login.</summary>
    Public Function NewAccount(Optional pwd As String = "p1") As String
        Dim login = "t" & Guid.NewGuid().ToString("N").Substring(0, 8)
        PostBack("main/userreqN.aspx?svr=127.0.0.1&db=demo", New Dictionary(Of String, String) From {
            {"txtName", "User " & login}, {"txtLogin", login}, {"txtPwd", pwd}, {"btnSubmit", "提交"}})
        Return login
    End Function
End Class
