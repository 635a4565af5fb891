Imports System.IO
Imports CoESFpAppLib
Imports CoESFpDriverLib

''' <summary>
''' Sign-in with a fingerprint (index.aspx, ESWeb10/matchFp.aspx) and a form's fingerprint fields
''' (RequestUrl/getDataForFpMatch.aspx), on templates made as 002's dialog makes them.
''' </summary>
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

    ''' <summary>
    ''' A one-row form whose fields ask for a fingerprint: of the work item's user (F3), of all users (F4), of the user that
    ''' Signer (F1) names (F5). Region (F2) is a tree field: its button holds the open form's key.
    ''' </summary>
    Private Const SignedForm As String = "
INSERT OR REPLACE INTO es_rt (id, name, menuPath) VALUES ('FPT', 'Signed form', 'Test');
INSERT OR REPLACE INTO es_rtsheet (rtId, no, name) VALUES ('FPT', 1, 'Form');
INSERT OR REPLACE INTO es_rttab (rtId, id, name, sheet, style) VALUES ('FPT', 1, 'Form', 1, 1);
INSERT OR REPLACE INTO es_rtfld (rtId, id, tabId, name, baseType, r, c, stdName, fpScope, fpFld, fpSign) VALUES
  ('FPT', 1, 1, 'Signer', 2, 2, 2, '', 0, 0, 0), ('FPT', 2, 1, 'Region', 4, 3, 2, 'Regions', 0, 0, 0),
  ('FPT', 3, 1, 'Owner', 2, 4, 2, '', 0, 0, 1), ('FPT', 4, 1, 'Anyone', 2, 5, 2, '', 1, 0, 1), ('FPT', 5, 1, 'Named', 2, 6, 2, '', 2, 1, 1);"

    ''' <summary>Signs in as login and opens the signed form, as a work item on its to-do list or new; gives the form's key (form: the page).</summary>
    Private Function OpenForm(b As Browser, login As String, workItem As Boolean, Optional ByRef form As String = Nothing) As String
        m_app.Store(File.ReadAllText(Path.Combine(m_app.Root, "templates", "expense.sql")) & SignedForm)
        Dim url = "Appfunc/main.aspx?repref=FPT&isReadOnly=0"
        If workItem Then url &= "&wiId=" & CStr(m_app.Store("INSERT INTO es_case (rtId, userId, creTime, updTime) SELECT 'FPT', id, '', '' FROM es_user WHERE login = @p0;
            INSERT INTO es_wi (rtId, wftId, wftName, userId, state, rcId) SELECT 'FPT', 1, 'Sign', id, 1, last_insert_rowid() FROM es_user WHERE login = @p0;
            SELECT last_insert_rowid();", login))
        b.SignIn(login, "p1")
        form = b.Get(url)
        Return Browser.BookKey(form)
    End Function

    ''' <summary>What getDataForFpMatch answers for the field at row r, column 2 of the form's sheet, after the cells in data.</summary>
    Private Shared Function FpData(b As Browser, k As String, r As Integer, Optional data As String = "") As String
        Return b.Post("RequestUrl/getDataForFpMatch.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"t", "0"}, {"r", CStr(r)}, {"c", "2"}, {"data", data}}, xhId:="7")
    End Function

    ''' <summary>The form's changed cells: Signer holds login.</summary>
    Private Shared Function Signer(login As String) As String
        Return "[{""t"":0,""r"":2,""c"":2,""v"":""" & login & """}]"
    End Function

    ''' <summary>The value of key in the page's JSON answer.</summary>
    Private Shared Function Part(json As String, key As String) As String
        Return Regex.Match(json, key & """?:(""(?<v>[^""]*)""|(?<v>[^,}]*))").Groups("v").Value
    End Function

    <Fact>
    Public Sub FingerprintField_GetsTheTemplatesOfTheUsersItAsksFor()
        Dim finger = "fp-" & Guid.NewGuid().ToString("N")
        Dim login = UserWithFinger(finger), other = UserWithFinger("fp-" & Guid.NewGuid().ToString("N"))
        Dim id = CStr(m_app.Store("SELECT id FROM es_user WHERE login = @p0", login))
        Dim otherId = CStr(m_app.Store("SELECT id FROM es_user WHERE login = @p0", other))
        Dim b As New Browser(m_app)
        Dim k = OpenForm(b, login, True)

        Dim owner = FpData(b, k, 4)
        Assert.Equal("true", Part(owner, "needMatchFp"))
        Assert.Equal(id, Part(owner, "users"))
        Assert.True(App.MatchFpFeatures(Convert.FromBase64String(Part(owner, "fpTmps")), 1, Press(finger)) >= 0)

        Dim all = Part(FpData(b, k, 5), "users").Split(","c)
        Assert.Contains(id, all)
        Assert.Contains(otherId, all)

        Assert.Equal(otherId, Part(FpData(b, k, 6, Signer(other)), "users"))
    End Sub

    ''' <summary>On a new form (no process step), the field that asks for the work item's user asks for all users.</summary>
    <Fact>
    Public Sub FingerprintField_OfTheWorkItemsUser_OnANewForm_AsksForAllUsers()
        Dim other = CStr(m_app.Store("SELECT id FROM es_user WHERE login = @p0", UserWithFinger("fp-" & Guid.NewGuid().ToString("N"))))
        Dim b As New Browser(m_app)
        Dim k = OpenForm(b, UserWithFinger("fp-" & Guid.NewGuid().ToString("N")), False)
        Assert.Contains(other, Part(FpData(b, k, 4), "users").Split(","c))
    End Sub

    ''' <summary>The form offers the match (links.js esFp) beside the fields that ask for a fingerprint only.</summary>
    <Fact>
    Public Sub FingerprintField_OffersTheMatchBesideItsBox()
        Dim form = ""
        OpenForm(New Browser(m_app), UserWithFinger("fp-" & Guid.NewGuid().ToString("N")), False, form)
        Assert.Contains("name=""f3"" value="""" /><input type=""button"" value=""指纹"" onclick=""esFp(this)"" />", form)
        Assert.Equal(3, Regex.Matches(form, "esFp\(this\)").Count)
    End Sub

    ''' <summary>On a new form (no process step), Signer names a user who has no template.</summary>
    <Fact>
    Public Sub FingerprintField_NamingAUserWithoutATemplate_AnswersAnError()
        Dim b As New Browser(m_app)
        Dim k = OpenForm(b, UserWithFinger("fp-" & Guid.NewGuid().ToString("N")), False)
        Dim answer = FpData(b, k, 6, Signer("admin"))
        Assert.Equal("false", Part(answer, "isOk"))
        Assert.Equal("-107", Part(answer, "errNum"))
        Assert.Contains("fingerprint template", answer)
    End Sub
End Class
