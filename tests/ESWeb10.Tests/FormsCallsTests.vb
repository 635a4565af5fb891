Imports System.IO

''' <summary>Forms, continued: a saved view of the cases of templates/expense.sql, and the JSON calls of its form's script.</summary>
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

    <Fact>
    Public Sub View_ListsTheItemsOfSavedCases_AndSortsThem()
        ' A template of its own, with two saved cases of one item each, and a view of its items.
        Dim rt = "V" & Guid.NewGuid().ToString("N").Substring(0, 8)
        m_app.Store("INSERT INTO es_rt (id, name) VALUES (@p0, 'Items'); INSERT INTO es_rttab (rtId, id, name, sheet, style) VALUES (@p0, 1, 'Items', 1, 2);" &
            "INSERT INTO es_rtfld (rtId, id, tabId, name, baseType, r, c) VALUES (@p0, 1, 1, 'Item', 2, 2, 1), (@p0, 2, 1, 'Amount', 1, 2, 2);" &
            "INSERT INTO es_case (rtId, userId, creTime, updTime) VALUES (@p0, 1, '', ''); INSERT INTO es_casev VALUES ((SELECT max(rcId) FROM es_case), 1, 1, 1, 'Taxi'), ((SELECT max(rcId) FROM es_case), 1, 1, 2, '12.5');" &
            "INSERT INTO es_case (rtId, userId, creTime, updTime) VALUES (@p0, 1, '', ''); INSERT INTO es_casev VALUES ((SELECT max(rcId) FROM es_case), 1, 1, 1, 'Hotel'), ((SELECT max(rcId) FROM es_case), 1, 1, 2, '80');" &
            "INSERT INTO es_view (name, rtId, tabId, bExport) VALUES ('Items', @p0, 1, 1)", rt)
        Dim b = Admin()
        Dim url = "Appfunc/view.aspx?repref=" & CStr(m_app.Store("SELECT id FROM es_view WHERE rtId = @p0", rt))
        Dim page = b.Get(url)
        Assert.Contains(">Amount<", page)
        Assert.Contains("getExportViewUrl", page)
        Assert.Contains("共 <span id=""lblRecordNum"">2</span>", page)
        Assert.True(page.IndexOf(">Taxi<") < page.IndexOf(">Hotel<"))
        Dim sortLink = Regex.Match(page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"" style=""[^""]*"">Item<").Groups(1).Value
        Dim sorted = b.PostBack(url, New Dictionary(Of String, String) From {{"__EVENTTARGET", sortLink}, {"__EVENTARGUMENT", ""}})
        Assert.True(sorted.IndexOf(">Hotel<") > 0 AndAlso sorted.IndexOf(">Hotel<") < sorted.IndexOf(">Taxi<"))
    End Sub

    <Fact>
    Public Sub View_Unknown_SaysSo()
        Dim page = Admin().Get("Appfunc/view.aspx?repref=999")
        Assert.Contains("No such view: 999", page)
        Assert.DoesNotContain("dbGrid1", page)
    End Sub

    ''' <summary>What the form's script hears for the dynamic field Detail (8) in item row r when that row's kind is typed as kind.</summary>
    Private Shared Function DynamicStd(b As Browser, k As String, r As Integer, kind As String) As String
        Dim data = "[{""t"":1,""r"":" & r & ",""c"":2,""v"":""" & kind & """}]"
        Return b.Post("RequestUrl/ESTable_getStd_forDynamicV1.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"fid", "8"}, {"t", "1"}, {"r", CStr(r)}, {"c", "4"}, {"data", data}}, xhId:="7")
    End Function

    <Fact>
    Public Sub DynamicField_TakesTheStandardThatItsRuleNamesForTheRow()
        Dim b = Admin()
        Dim k = Regex.Match(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"), "popupTree\.aspx\?k=(\w+)").Groups(1).Value
        Dim travel = DynamicStd(b, k, 3, "Travel")
        Assert.Contains("""isOk"":true", travel)
        Assert.Contains("""sn"":""Regions,8""", travel)
        Assert.Equal("7", b.LastHeaders.GetValues("xh-id").First())
        Assert.Contains("""sn"":""Depts,8""", DynamicStd(b, k, 2, "Meals"))
        Assert.Contains("""sn"":"",8""", DynamicStd(b, k, 2, "Hotel"))
    End Sub

    <Fact>
    Public Sub DynamicField_WithoutSignIn_IsRefused()
        Dim answer = New Browser(m_app).Post("RequestUrl/ESTable_getStd_forDynamicV1.aspx?k=x", New Dictionary(Of String, String) From {{"fid", "8"}}, xhId:="8")
        Assert.Contains("""isOk"":false", answer)
        Assert.Contains("""errNum"":-2", answer)
    End Sub

    <Fact>
    Public Sub DynamicField_WhoseRuleFails_SaysWhy()
        m_app.Store("UPDATE es_rtdyn SET opCond = 'F6 +' WHERE rtId = 'EXP' AND fldId = 8")
        Dim b = Admin()
        Dim k = Regex.Match(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"), "popupTree\.aspx\?k=(\w+)").Groups(1).Value
        Dim answer = DynamicStd(b, k, 2, "Travel")
        Assert.Contains("""isOk"":false", answer)
        Assert.Contains("获取动态数据规范出错", answer)
        Assert.DoesNotContain("""sn""", answer)
    End Sub

    <Fact>
    Public Sub ExpandForm_AddsRowsToTheRepeatingTable_AndFillsThem()
        Dim b = Admin()
        Dim k = Regex.Match(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"), "popupTree\.aspx\?k=(\w+)").Groups(1).Value
        Dim rows = Function(n As Integer) Regex.Matches(b.Get("RequestUrl/ESTable_getRowsV1.aspx?k=" & k & "&sheetNo=1&begin=1&n=" & n), "fid='5'").Count
        Assert.Equal(3, rows(4))
        Dim ok = b.Post("RequestUrl/expendForm.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"cs", "1"}, {"cr", "2"}, {"cc", "1"}, {"num", "2"}, {"fillnum", "1"}, {"flds", ""},
            {"data", "[{""t"":1,""r"":6,""c"":1,""v"":""Parking"",""txt"":""Parking""}]"}}, xhId:="7")
        Assert.Contains("isOk\"":true", ok)
        Assert.Equal("7", b.LastHeaders.GetValues("xh-id").First())
        Assert.Equal(5, rows(6))
        Assert.Contains("v='Parking' fid='5'", b.Get("RequestUrl/ESTable_getRowsV1.aspx?k=" & k & "&sheetNo=1&begin=6&n=1"))
    End Sub

    <Fact>
    Public Sub RequestCal_TotalsTheAmounts_IntoTheFormulaCell()
        Dim b = Admin()
        Dim k = Regex.Match(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"), "popupTree\.aspx\?k=(\w+)").Groups(1).Value
        Dim res = b.Post("RequestUrl/requestCal.aspx?k=" & k, New Dictionary(Of String, String) From {
            {"t", "1"}, {"r", "3"}, {"c", "3"}, {"auto", "1"}, {"data", "[{""t"":1,""r"":2,""c"":3,""v"":""9""},{""t"":1,""r"":3,""c"":3,""v"":""3.5""}]"}}, xhId:="8")
        Assert.Contains("""isOk"":true", res)
        Assert.Contains("""v"":""12.5""", res)
        Assert.Equal("8", b.LastHeaders.GetValues("xh-id").First())
        Assert.Contains("v='12.5' fid='9'", b.Get("RequestUrl/ESTable_getRowsV1.aspx?k=" & k & "&sheetNo=0&begin=6&n=1"))
    End Sub
End Class
