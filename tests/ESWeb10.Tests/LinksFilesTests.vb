Imports System.IO

''' <summary>
''' Links between cases, attachments and pictures, printing: template LNK (made in the set-up beside templates/expense.sql)
''' has link fields to its own cases and to an outside address; each test opens a LNK form and works from it.
''' </summary>
<Collection("web")>
Public Class LinksFilesTests
    ''' <summary>
    ''' The shared app of the "web" collection; every test reads and writes its store and requests
    ''' pages under its base URL, so rows one test adds can be seen by later tests.
    ''' </summary>
    Private ReadOnly m_app As WebApp

    Public Sub New(app As WebApp)
        m_app = app
        m_app.Store(File.ReadAllText(Path.Combine(app.Root, "templates", "expense.sql")))
        ' Fields: 101 Title, 102 Ref (opens the LNK case titled so, mode 1: editable), 103 NewRef (mode 2: a new case with the
        ' title passed when none matches), 104 Site (an outside address, with the title), 105 Region (a tree: the form's key),
        ' 108 Tmpl (opens the case titled as Ref of the template named in its cell);
        ' sheet 2: rows of 106 Label and 107 Qty, and a chart of them.
        m_app.Store("INSERT OR REPLACE INTO es_rt (id, name, menuPath) VALUES ('LNK', 'Linked', 'Tests');
            INSERT OR REPLACE INTO es_rtsheet (rtId, no, name) VALUES ('LNK', 1, 'Main');
            INSERT OR REPLACE INTO es_rttab (rtId, id, name, sheet, style) VALUES ('LNK', 101, 'Main', 1, 1);
            INSERT OR REPLACE INTO es_rtfld (rtId, id, tabId, name, baseType, r, c, stdName, linkType, linkPara, linkRtId, linkUrl, linkEditMode) VALUES
              ('LNK', 101, 101, 'Title', 2, 2, 2, '', 0, '', '', '', 0), ('LNK', 102, 101, 'Ref', 2, 3, 2, '', 1, '101=102', 'LNK', '', 1),
              ('LNK', 103, 101, 'NewRef', 2, 4, 2, '', 1, '101=103:1:1', 'LNK', '', 2),
              ('LNK', 104, 101, 'Site', 2, 5, 2, '', 2, 'q=101', '', @p0, 0), ('LNK', 105, 101, 'Region', 4, 6, 2, 'Regions', 0, '', '', '', 0),
              ('LNK', 108, 101, 'Tmpl', 2, 7, 2, '', 3, '101=102', '', '', 1);
            DELETE FROM es_tmpacl WHERE rtId = 'LNK';
            INSERT INTO es_tmpacl (rtId, authType, userId, c, r) VALUES ('LNK', 1, 1, 1, 1);
            INSERT OR REPLACE INTO es_rtsheet (rtId, no, name) VALUES ('LNK', 2, 'Data');
            INSERT OR REPLACE INTO es_rttab (rtId, id, name, sheet, style) VALUES ('LNK', 102, 'Data', 2, 2);
            INSERT OR REPLACE INTO es_rtfld (rtId, id, tabId, name, baseType, r, c) VALUES ('LNK', 106, 102, 'Label', 2, 2, 1), ('LNK', 107, 102, 'Qty', 1, 2, 2);
            INSERT OR REPLACE INTO es_rtchart (rtId, id, sheet, name, chartType, r1, c1, r2, c2) VALUES ('LNK', 1, 2, 'Qty by label', 51, 1, 1, 4, 2);", m_app.BaseUrl & "index.aspx")
    End Sub

    ''' <summary>A case of LNK with the given title, made in the store.</summary>
    Private Function NewCase(title As String) As String
        ' The new case's id is read back as max(rcId), so nothing else may insert into es_case
        ' between these two statements. The title is then stored as field 101, row 1 of tab 101,
        ' which is the value the link fields match on.
        m_app.Store("INSERT INTO es_case (rtId, userId, creTime, updTime) VALUES ('LNK', 1, '2026-01-01', '2026-01-01')")
        Dim rcId = CStr(m_app.Store("SELECT max(rcId) FROM es_case"))
        m_app.Store("INSERT INTO es_casev (rcId, tabId, rn, fldId, v) VALUES (@p0, 101, 1, 101, @p1)", rcId, title)
        Return rcId
    End Function

    ''' <summary>A signed-in administrator with a new LNK form open; k is its book's key.</summary>
    Private Function OpenForm(ByRef k As String, Optional ByRef form As String = Nothing) As Browser
        ' Signs in as admin and opens a fresh, editable LNK form. BookKey pulls the book's key out
        ' of the page, and the assert stops the test at once when none is found. form is an
        ' optional ByRef, so only callers that want the HTML need to pass a variable.
        Dim b As New Browser(m_app)
        b.SignIn("admin", "admin")
        form = b.Get("Appfunc/main.aspx?repref=LNK&aepUrl=rcFrame.aspx&isReadOnly=0")
        k = Browser.BookKey(form)
        Assert.NotEqual("", k)
        Return b
    End Function

    ''' <summary>openLink for field fld with the form's cell (r, c) set to v.</summary>
    Private Shared Function Follow(b As Browser, k As String, fld As Integer, r As Integer, v As String) As String
        ' Builds the one-cell JSON array that the form's script sends: type 0, row r, column 2
        ' (every LNK link field is in column 2), value v. For example, Follow(b, k, 102, 3,
        ' "Tabc") follows Ref with cell (3,2) = "Tabc". v is not JSON-escaped, so callers pass
        ' plain titles.
        Dim cells = Web.HttpUtility.UrlEncode("[{""t"":0,""r"":" & r & ",""c"":2,""v"":""" & v & """}]")
        Return b.Get("RequestUrl/openLink.aspx?k=" & k & "&fld=" & fld & "&r=" & r & "&c=2&v=" & cells)
    End Function

    Private Shared Function Title() As String
        ' "T" plus the first 8 hex digits of a new GUID, for example "T3f9a01bc", so titles made
        ' by different tests and runs never match each other's cases.
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    <Fact>
    Public Sub Link_OpensTheMatchingCase_EditableWithTheRight_ElseReadOnly()
        ' Ref (mode 1) finds the case by title. With only the c/r right its title input comes back
        ' disabled.
        Dim t = Title(), rcId = NewCase(t), k = ""
        Dim b = OpenForm(k)
        Dim page = Follow(b, k, 102, 3, t)
        Assert.Contains("value=""" & t & """ disabled=""disabled""", page)
        ' Adds a second ACL row with u. The next test's constructor deletes it again.
        m_app.Store("INSERT INTO es_tmpacl (rtId, authType, userId, u) VALUES ('LNK', 1, 1, 1)")
        ' With u granted, the same link gives an editable f101 and a save button.
        page = Follow(b, k, 102, 3, t)
        Assert.Contains("name=""f101"" value=""" & t & """ />", page)
        Assert.Contains("btnSave", page)
    End Sub

    <Fact>
    Public Sub Link_WithNoMatch_OpensANewCaseWithThePassedValue_OrNothing()
        Dim t = Title(), k = ""
        Dim b = OpenForm(k)
        ' NewRef (mode 2) finds no case titled t, so it opens a new case with f101 filled in; Ref
        ' (mode 1) with the same missing title answers with a page that closes its window.
        Dim page = Follow(b, k, 103, 4, t)
        Assert.Contains("name=""f101"" value=""" & t & """ />", page)
        Assert.Contains("window.close()", Follow(b, k, 102, 3, t))
    End Sub

    <Fact>
    Public Sub Link_WithTheFormsCellsPosted_AsLongAsTheyAre()
        Dim t = Title(), rcId = NewCase(t), k = ""
        Dim b = OpenForm(k)
        ' As the form's script sends them (encoded once more, as the page decodes v): a title longer than a query string may be.
        Dim cells = "[{""t"":0,""r"":2,""c"":2,""v"":""" & New String("x"c, 3000) & """},{""t"":0,""r"":3,""c"":2,""v"":""" & t & """}]"
        ' Row 2 carries 3000 characters and row 3 the title. Ref's link at row 3 still finds the
        ' case because the cells travel in the POST body rather than the query.
        Dim page = b.Post("RequestUrl/openLink.aspx?k=" & k & "&fld=102&r=3&c=2", New Dictionary(Of String, String) From {{"v", Web.HttpUtility.UrlEncode(cells)}})
        Assert.Contains("value=""" & t & """ disabled=""disabled""", page)
    End Sub

    <Fact>
    Public Sub Link_ToTheTemplateNamedInTheCell()
        Dim t = Title(), rcId = NewCase(t), k = ""
        Dim b = OpenForm(k)
        ' Tmpl (mode 3) reads the template name from its own cell (7,2) and the title from Ref's
        ' cell (3,2), per linkPara 101=102.
        Dim url = "RequestUrl/openLink.aspx?k=" & k & "&fld=108&r=7&c=2&v="
        ' "{0}" is filled by Replace, not String.Format, since Format would take the JSON's own
        ' braces as placeholders.
        Dim cells = "[{""t"":0,""r"":3,""c"":2,""v"":""" & t & """},{""t"":0,""r"":7,""c"":2,""v"":""{0}""}]"
        Assert.Contains("value=""" & t & """ disabled=""disabled""", b.Get(url & Web.HttpUtility.UrlEncode(cells.Replace("{0}", "LNK"))))
        ' A template name that doesn't exist gives the closing page instead of a case.
        Assert.Contains("window.close()", b.Get(url & Web.HttpUtility.UrlEncode(cells.Replace("{0}", "NOPE"))))
    End Sub

    <Fact>
    Public Sub Link_ToACaseOrAWorkItemById()
        Dim t = Title(), rcId = NewCase(t), k = ""
        Dim b = OpenForm(k)
        ' An id alone opens the case with that rcId.
        Assert.Contains("value=""" & t & """", b.Get("RequestUrl/openLink.aspx?id=" & rcId))
        ' A work item in state 1 on the case; its id is read back as max(id).
        m_app.Store("INSERT INTO es_wi (rtId, wftId, wftName, userId, state, rcId) VALUES ('LNK', 1, 'Fill', 1, 1, @p0)", rcId)
        Dim wiId = CStr(m_app.Store("SELECT max(id) FROM es_wi"))
        ' A leading colon makes the id a work item id: the page shows the item's case and a submit
        ' for btnUntreadWi. An id with no case, such as 999999, closes the window.
        Dim page = b.Get("RequestUrl/openLink.aspx?id=:" & wiId)
        Assert.Contains("value=""" & t & """", page)
        Assert.Contains("submit=btnUntreadWi", page)
        Assert.Contains("window.close()", b.Get("RequestUrl/openLink.aspx?id=999999"))
    End Sub

    <Fact>
    Public Sub Link_ToAnOutsideAddress_GoesThroughOpenLinkBlank()
        Dim k = ""
        Dim b = OpenForm(k)
        ' Site's outside address is the app's index.aspx, whose page holds txtUidMatchedByFp.
        ' openLinkBlank with no parameters closes the window.
        Assert.Contains("txtUidMatchedByFp", Follow(b, k, 104, 5, "x"))
        Assert.Contains("window.close()", b.Get("RequestUrl/openLinkBlank.aspx"))
    End Sub

    <Fact>
    Public Sub Link_Errors_NoCellOrNoTemplate()
        Dim k = ""
        Dim b = OpenForm(k)
        ' With no r and c in the query, the page answers with its no-location message.
        Assert.Contains("未指定链接位置。", b.Get("RequestUrl/openLink.aspx?k=" & k & "&fld=102"))
        ' Pointing Ref at an unknown template makes the error page name that template. Finally
        ' puts 'LNK' back even when the assert fails.
        m_app.Store("UPDATE es_rtfld SET linkRtId = 'NOPE' WHERE rtId = 'LNK' AND id = 102")
        Try
            ' A fresh form is opened after the change, and its key replaces k.
            Assert.Contains("NOPE", Follow(OpenForm(k), k, 102, 3, "x"))
        Finally
            m_app.Store("UPDATE es_rtfld SET linkRtId = 'LNK' WHERE rtId = 'LNK' AND id = 102")
        End Try
    End Sub

    <Fact>
    Public Sub Attachment_Uploaded_SavedWithTheCase_AndDeleted()
        Dim k = "", t = Title(), form = ""
        Dim b = OpenForm(k, form)
        Dim no = "n" & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' ExtraParas is "<no>|0-5-2": the type-row-column form of the form's option values (Title
        ' is 101|0-2-2), here row 5, column 2, which is Site, also given as hidFldId 104. The file
        ' is stored as "<no>_a.txt" in web/chart.
        Dim answer = b.PostFile("RequestUrl/FileUploadStatus.aspx?k=" & k, "File1", "a.txt", "hello",
                                New Dictionary(Of String, String) From {{"OpType", "InsertFile"}, {"ExtraParas", no & "|0-5-2"}, {"hidFldId", "104"}})
        Assert.Contains("feedback("""", """ & no & "_a.txt"", ""InsertFile"",""a.txt"")", answer)
        Dim file = Path.Combine(m_app.Root, "web", "chart", no & "_a.txt")
        Assert.Equal("hello", IO.File.ReadAllText(file))
        ' The first form's hidden fields carry its page state and key. Only the title and the save
        ' button are added.
        Dim fields = Browser.HiddenFields(form)
        fields("f101") = t
        fields("btnSave") = "保存"
        Dim saved = b.Post("Appfunc/main.aspx?repref=LNK&aepUrl=rcFrame.aspx&isReadOnly=0", fields)
        ' The save answer loads its dialog through the preSave iframe. Its HTML-decoded src, taken
        ' relative to Appfunc, finishes the save and reports success.
        Dim dialog = Web.HttpUtility.HtmlDecode(Regex.Match(saved, "<iframe name=""preSave"" id=""preSave"" src=""([^""]+)""").Groups(1).Value)
        Assert.Contains("保存成功。", b.Get("Appfunc/" & dialog))
        ' The link row for this upload is found through the case whose field value is the title.
        Assert.Equal("a.txt", CStr(m_app.Store("SELECT l.fileName FROM es_caselink l JOIN es_casev v ON v.rcId = l.rcId WHERE v.v = @p0 AND l.no = @p1", t, no)))
        Dim rcId = CStr(m_app.Store("SELECT rcId FROM es_casev WHERE fldId = 101 AND v = @p0", t))
        ' A day on, downloadXl.aspx empties the chart folder of the file; the saved case keeps it and puts it back when it opens.
        IO.File.SetLastWriteTime(file, Now.AddDays(-2))
        ' The write time was set two days back, so this request counts the file as old enough to
        ' clear.
        b.Get("Appfunc/downloadXl.aspx")
        Assert.False(IO.File.Exists(file))
        ' Opening the saved case read-only writes the file back to the chart folder and links it
        ' relative to chart.
        Assert.Contains("<a href=""../chart/" & no & "_a.txt"">a.txt</a>", b.Get("Appfunc/main.aspx?repref=LNK&isReadOnly=1&rcId=" & rcId))
        Assert.Equal("hello", IO.File.ReadAllText(file))

        ' DeleteFile is posted as an XHR with the stored name. It must answer isOk true and remove
        ' the file.
        Dim del = b.Post("RequestUrl/FileUploadStatus.aspx?k=" & k, New Dictionary(Of String, String) From {
                         {"fileName", no & "_a.txt"}, {"OpType", "DeleteFile"}, {"ExtraParas", no & "|0-5-2"}}, xhId:="7")
        Assert.Matches("isOk\W+true", del)
        Assert.False(IO.File.Exists(file))
        ' A zero-byte image upload gets the failure feedback.
        Assert.Contains("feedback(""上传文件失败"");", b.PostFile("RequestUrl/FileUploadStatus.aspx?k=" & k, "File1", "empty.png", "",
                        New Dictionary(Of String, String) From {{"OpType", "InsertImage"}, {"ExtraParas", no & "|0-5-2"}}))
    End Sub

    <Fact>
    Public Sub Attachment_WhoseNameHoldsASpace_IsServed_AndDeleted()
        Dim k = ""
        Dim b = OpenForm(k)
        Dim no = "n" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim answer = b.PostFile("RequestUrl/FileUploadStatus.aspx?k=" & k, "File1", "trip notes.txt", "hello",
                                New Dictionary(Of String, String) From {{"OpType", "InsertFile"}, {"ExtraParas", no & "|0-5-2"}, {"hidFldId", "104"}})
        ' The second argument of feedback is the stored name.
        Dim stored = Regex.Match(answer, "feedback\("""", ""([^""]+)""").Groups(1).Value
        ' The space is percent-encoded in the stored name ("trip notes.txt" becomes
        ' "<no>_trip%20notes.txt"), and a GET of chart/ with that name serves the file.
        Assert.Equal(no & "_trip%20notes.txt", stored)
        Assert.Equal("hello", b.Get("chart/" & stored))
        ' 删除 posts the name that the form's script decoded.
        b.Post("RequestUrl/FileUploadStatus.aspx?k=" & k, New Dictionary(Of String, String) From {
               {"fileName", Uri.UnescapeDataString(stored)}, {"OpType", "DeleteFile"}, {"ExtraParas", no & "|0-5-2"}}, xhId:="7")
        ' On disk the name holds a real space. Deleting with the decoded name removes that file.
        Assert.False(IO.File.Exists(Path.Combine(m_app.Root, "web", "chart", no & "_trip notes.txt")))
    End Sub

    <Fact>
    Public Sub Attachment_WhoseNameHoldsAQuoteAndATag_IsHandedToTheFormAsAString()
        Dim k = ""
        Dim b = OpenForm(k)
        ' A browser sends a quote in a file's name as %22.
        Dim answer = b.PostFile("RequestUrl/FileUploadStatus.aspx?k=" & k, "File1", "a%22<b>x.txt", "hello",
                                New Dictionary(Of String, String) From {{"OpType", "InsertFile"}, {"ExtraParas", "q" & Guid.NewGuid().ToString("N").Substring(0, 6) & "|0-5-2"}, {"hidFldId", "104"}})
        Assert.Contains("""InsertFile"",""a%22\u003cb\u003ex.txt"");", answer)
    End Sub

    <Fact>
    Public Sub DelFile_RemovesAChartFile_OnlyInTheChartFolder()
        Dim k = ""
        Dim b = OpenForm(k)
        Dim name = "d" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".png"
        Dim file = Path.Combine(m_app.Root, "web", "chart", name)
        IO.File.WriteAllText(file, "x")
        ' Only the name part of sfN counts: "../web.config/<name>" deletes chart/<name>, and
        ' web/web.config is still there afterwards.
        Assert.Matches("bOk\W+true", b.Post("RequestUrl/delFile.aspx", New Dictionary(Of String, String) From {{"sfN", "../web.config/" & name}}, xhId:="1"))
        Assert.False(IO.File.Exists(file))
        Assert.True(IO.File.Exists(Path.Combine(m_app.Root, "web", "web.config")))
    End Sub

    <Fact>
    Public Sub Chart_DrawnWithTheForm_AndRedrawnWithANewTypeAndData()
        Dim k = "", form = ""
        Dim b = OpenForm(k, form)
        ' The form's chart image src is "../chart/<word>.png". Substring(3) drops "../" to give
        ' its path under web.
        Dim src = Regex.Match(form, "<img class=""chart"" alt=""Qty by label"" src=""(\.\./chart/\w+\.png)""").Groups(1).Value
        Dim file = Path.Combine(m_app.Root, "web", src.Substring(3))
        Dim before = IO.File.ReadAllBytes(file)
        ' Sheet-2 cells (t 1): label a with qty 5 in row 2, label b with qty 15 in row 3.
        Dim data = "[{""t"":1,""r"":2,""c"":1,""v"":""a""},{""t"":1,""r"":2,""c"":2,""v"":""5""},{""t"":1,""r"":3,""c"":1,""v"":""b""},{""t"":1,""r"":3,""c"":2,""v"":""15""}]"
        ' p is the image src with a "?1" suffix and t is the new chart type 61. The answer names
        ' the same src, and the file's bytes change.
        Dim answer = b.Post("RequestUrl/getChart.aspx?k=" & k, New Dictionary(Of String, String) From {{"p", src & "?1"}, {"t", "61"}, {"data", data}}, xhId:="5")
        Assert.Matches("isOk\W+true", answer)
        Assert.Contains(src, answer)
        Assert.NotEqual(before, IO.File.ReadAllBytes(file))
        Dim after As New Drawing.Bitmap(New MemoryStream(IO.File.ReadAllBytes(file)))
        ' Pixel (185, 60) is no longer white, so something was drawn there.
        Assert.NotEqual(Drawing.Color.White.ToArgb, after.GetPixel(185, 60).ToArgb)
        ' An empty type and data give errNum -69. A chart file that doesn't exist gives isOk
        ' false.
        Assert.Matches("errNum\W+-69", b.Post("RequestUrl/getChart.aspx?k=" & k, New Dictionary(Of String, String) From {{"p", src}, {"t", ""}, {"data", ""}}, xhId:="5"))
        Assert.Matches("isOk\W+false", b.Post("RequestUrl/getChart.aspx?k=" & k, New Dictionary(Of String, String) From {{"p", "../chart/none.png"}, {"t", "61"}, {"data", ""}}, xhId:="5"))
    End Sub

    <Fact>
    Public Sub Form_OffersLinks_Upload_Print_AndTheChartMenu()
        Dim k = "", form = ""
        OpenForm(k, form)
        ' Ref (linkType 1) gets an esLink anchor right after its input; Title (linkType 0) gets
        ' none.
        Assert.Contains("name=""f102"" value="""" /><a class=""lnk"" href=""#"" onclick=""return esLink(this, 102)"">", form)
        Assert.DoesNotContain("esLink(this, 101)", form)
        ' Title's entry starts 0,2,2, its type, row and column, the same triple used in its option
        ' value below.
        Assert.Contains("data-cells=""{&quot;101&quot;:[0,2,2,1]", form)
        Assert.Contains("<option value=""101|0-2-2"">Title</option>", form)
        ' The upload frame is keyed by the same book key as the form.
        Assert.Contains("src=""../RequestUrl/FileUploadStatus.aspx?k=" & k & """ onload=""esUpFrame(this)""", form)
        Assert.Contains("onclick=""esPrint()""", form)
        Assert.Matches("<img class=""chart""[^>]+/><br /><select class=""chartType"" onchange=""esChart\(this\)"">", form)
    End Sub

    <Fact>
    Public Sub Charts_EachStandAboveItsOwnTypeMenu()
        ' A second chart on sheet 2. It is deleted right after the form opens, before any assert,
        ' so other tests never see it.
        m_app.Store("INSERT OR REPLACE INTO es_rtchart (rtId, id, sheet, name, chartType, r1, c1, r2, c2) VALUES ('LNK', 2, 2, 'Qty as pie', 5, 1, 1, 4, 2)")
        Dim k = "", form = ""
        OpenForm(k, form)
        m_app.Store("DELETE FROM es_rtchart WHERE rtId = 'LNK' AND id = 2")
        ' Every chart sits in its own div: image, line break, type menu. Two charts give two
        ' matches.
        Assert.Equal(2, Regex.Matches(form, "<div><img class=""chart""[^>]+/><br /><select class=""chartType""[^>]*>.*?</select></div>").Count)
    End Sub

    <Fact>
    Public Sub AfterPrint_RecordsThePrintTime_AndRefusesAnUnknownCase()
        Dim k = ""
        Dim b = OpenForm(k)
        Dim rcId = NewCase(Title())
        ' afterPrint is posted as an XHR with an empty body. The store returns printCount as a
        ' Long, 1 for a new case.
        Assert.Matches("isOk\W+true", b.Post("RequestUrl/afterPrint.aspx?rcId=" & rcId, New Dictionary(Of String, String), xhId:="3"))
        Assert.Equal(1L, m_app.Store("SELECT printCount FROM es_case WHERE rcId = @p0", rcId))
        ' A case that doesn't exist gives errNum -34.
        Assert.Matches("errNum\W+-34", b.Post("RequestUrl/afterPrint.aspx?rcId=999999", New Dictionary(Of String, String), xhId:="3"))
        Assert.Contains("所有工作表", b.Get("Appfunc/prePrintOptions.aspx"))
    End Sub
End Class

Partial Public Class Browser
    ''' <summary>Posts a Web Forms page back as a browser sends a file input: multipart, its hidden fields, the given ones and the file.</summary>
    Public Function PostFile(url As String, input As String, fileName As String, content As String, fields As Dictionary(Of String, String)) As String
        ' GETs the page first to take its hidden fields. The given fields then override those of
        ' the same name; every field goes as a string part, and the file last.
        Dim f = HiddenFields([Get](url))
        Dim body As New MultipartFormDataContent
        For Each kv In fields
            f(kv.Key) = kv.Value
        Next
        For Each kv In f
            body.Add(New StringContent(kv.Value), kv.Key)
        Next
        ' The content is UTF-8 encoded, and an empty string gives a zero-byte file, which the
        ' empty-image case relies on.
        body.Add(New ByteArrayContent(Text.Encoding.UTF8.GetBytes(content)), input, fileName)
        Return Send(New HttpRequestMessage(HttpMethod.Post, m_app.BaseUrl & url) With {.Content = body}, Nothing)
    End Function
End Class
