Imports CoESFpAppLib
Imports CoESFpDriverLib

''' <summary>Sign-in with a fingerprint (index.aspx, ESWeb10/matchFp.aspx) on templates made as 002's dialog makes them.</summary>
<Collection("web")>
Public Class FingerprintTests
    Private ReadOnly m_app As WebApp
    Private Shared ReadOnly App As New ESFpApp

    Public Sub New(app As WebApp)
        m_app = app
    End Sub

    ''' <summary>The feature of a press of the finger on the reader stand-in.</summary>
    Private Shared Function Press(finger As String) As Byte()
        Environment.SetEnvironmentVariable("ESFP_FINGER", finger)
        Dim x, y, size As Integer
        App.GetSize(x, y, size)
        Dim image(x * y) As Byte, feature(size + 1) As Byte
        Call New ESFpDriver().ReadFpImage(image)
        Assert.Equal(1, App.GetFpFeatureFromImage(image, feature))
        Return feature
    End Function

    ''' <summary>A user with the Base64 template of three presses merged, as the dialog hands it back; gives the login.</summary>
    Private Function UserWithFinger(finger As String) As String
        Dim features = {Press(finger), Press(finger), Press(finger)}
        Dim template(features(0).Length - 1) As Byte
        Assert.Equal(1, App.GetFpTemplate(features.SelectMany(Function(f) f).ToArray(), template))
        Dim login = New Browser(m_app).NewAccount()
        m_app.Store("INSERT INTO es_fptmp (userId, mainTmp) SELECT id, @p1 FROM es_user WHERE login = @p0", login, Convert.ToBase64String(template))
        Return login
    End Function

    Private Shared Function SignInByFp(b As Browser, login As String, uidMatchedByFp As String) As String
        Return b.PostBack("index.aspx", New Dictionary(Of String, String) From {
            {"txtServerName", "127.0.0.1"}, {"txtDB", "demo"}, {"txtUid", login}, {"txtPwd", ""},
            {"txtUidMatchedByFp", uidMatchedByFp}, {"btnSubmit", "登录"}})
    End Function

    <Fact>
    Public Sub FingerprintSignIn_HandsOutTheTemplates_AndSignsInTheUserWhoseTemplateMatched()
        Dim login = UserWithFinger("fp-" & Guid.NewGuid().ToString("N"))
        Dim b As New Browser(m_app)
        Dim page = SignInByFp(b, login, "")
        Assert.Contains("OpenFpWindow();", page)
        Assert.Contains("fpMatched", b.Get(Regex.Match(page, "window.open\('([^']+)'").Groups(1).Value))

        ' What the match window does: a new press of the finger against the templates handed out.
        Dim tmps = Regex.Match(page, "var sFpTemplates = '([^']*)'").Groups(1).Value.Split(","c)
        Dim ids = Regex.Match(page, "var sFpUserIds = '([^']*)'").Groups(1).Value.Split(","c)
        Dim feature = Press(Environment.GetEnvironmentVariable("ESFP_FINGER"))
        Dim k = Array.FindIndex(tmps, Function(t) App.MatchFpFeatures(Convert.FromBase64String(t), 1, feature) >= 0)
        Assert.True(k >= 0)

        Assert.Contains("main/frameset.aspx", SignInByFp(b, login, ids(k)))
        Assert.Contains("<title>User " & login & "@ [demo]</title>", b.Get("main/frameset.aspx"))
    End Sub

    <Fact>
    Public Sub FingerprintSignIn_AsAUserWithoutTheAccountsTemplate_IsRefused()
        Dim login = UserWithFinger("fp-" & Guid.NewGuid().ToString("N"))
        Dim page = SignInByFp(New Browser(m_app), login, "1")
        Assert.DoesNotContain("main/frameset.aspx", page)
        Assert.DoesNotContain("OpenFpWindow();", page)
        Assert.NotEqual("", Browser.Status(page))
    End Sub
End Class
