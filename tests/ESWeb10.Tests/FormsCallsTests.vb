Imports System.IO

''' <summary>Forms, continued: a saved view of the cases of templates/expense.sql.</summary>
<Collection("web")>
Public Class FormsCallsTests
    Private ReadOnly m_app As WebApp

    Public Sub New(app As WebApp)
        m_app = app
        m_app.Store(File.ReadAllText(Path.Combine(app.Root, "templates", "expense.sql")))
    End Sub

    Private Function Admin() As Browser
        Dim b As New Browser(m_app)
        b.SignIn("admin", "admin")
        b.Get("main/frameset.aspx")
        Return b
    End Function

    ''' <summary>A saved case with the given items (item, amount), as the form saves it.</summary>
    Private Function NewCase(b As Browser, ParamArray items() As String) As String
        Dim title = "Trip " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim url = "Appfunc/main.aspx?repref=EXP&isReadOnly=0"
        Dim fields As New Dictionary(Of String, String) From {{"f1", title}, {"btnSave", "保存"}}
        For i = 0 To items.Length - 1 Step 2
            fields("f5_" & (i \ 2 + 1)) = items(i)
            fields("f7_" & (i \ 2 + 1)) = items(i + 1)
        Next
        Dim page = b.PostBack(url, fields)
        Dim dialog = Web.HttpUtility.HtmlDecode(Regex.Match(page, "<iframe name=""preSave"" id=""preSave"" src=""([^""]+)""").Groups(1).Value)
        Assert.Contains("保存成功。", b.Get("Appfunc/" & dialog))
        Return CStr(m_app.Store("SELECT rcId FROM es_casev WHERE fldId = 1 AND v = @p0", title))
    End Function

    <Fact>
    Public Sub View_ListsTheItemsOfSavedCases_AndSortsThem()
        Dim b = Admin()
        Dim item1 = "Z" & Guid.NewGuid().ToString("N").Substring(0, 6), item2 = "A" & Guid.NewGuid().ToString("N").Substring(0, 6)
        NewCase(b, item1, "12.5", item2, "80")
        Dim url = "Appfunc/view.aspx?repref=1"
        Dim page = b.Get(url)
        Assert.Contains(">Amount<", page)
        Assert.Contains(item1, page)
        Assert.Contains(item2, page)
        Assert.Contains("getExportViewUrl", page)
        Dim total = CLng(m_app.Store("SELECT count(*) FROM (SELECT DISTINCT v.rcId, v.rn FROM es_casev v JOIN es_case c ON c.rcId = v.rcId WHERE c.rtId = 'EXP' AND v.tabId = 2)"))
        Assert.Contains("共 <span id=""lblRecordNum"">" & total & "</span>", page)
        Dim sortLink = Regex.Match(page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"" style=""[^""]*"">Item<").Groups(1).Value
        Assert.NotEqual("", sortLink)
        Dim sorted = b.PostBack(url, New Dictionary(Of String, String) From {{"__EVENTTARGET", sortLink}, {"__EVENTARGUMENT", ""}})
        Dim first = Regex.Match(sorted, ">([A-Z][0-9a-f]{6})</td>").Groups(1).Value
        Assert.Equal(m_app.Store("SELECT min(v) FROM es_casev v JOIN es_case c ON c.rcId = v.rcId WHERE c.rtId = 'EXP' AND v.fldId = 5 AND v.v GLOB '[A-Z][0-9a-f][0-9a-f][0-9a-f][0-9a-f][0-9a-f][0-9a-f]'"), first)
    End Sub

    <Fact>
    Public Sub View_Unknown_SaysSo()
        Dim page = Admin().Get("Appfunc/view.aspx?repref=999")
        Assert.Contains("No such view: 999", page)
        Assert.DoesNotContain("dbGrid1", page)
    End Sub
End Class
