Imports ESCommon
Imports System.IO
Imports System.Text
Imports System.Configuration
Imports System.Data
Imports System.Web.HttpContext
Imports System.Web
Imports ESWeb10.ESWeb10.ws
Imports ESWeb10.ESWeb10.inc

''' <summary>
''' Code-behind for a page that attaches or detaches an uploaded file, an image or a URL link on one
''' sheet cell of a book: Page_Load reads the posted operation and cell position into fields, then
''' hands off to insertFile, deleteFile or insertLink, which use removePicFromXMl to drop the cell's
''' existing database row.
''' </summary>
Public Class FileUpload
    Inherits ESBasePage

    ''' <summary>
    ''' URL posted in the hidHidden "hidUrl" form field; set only for InsertLink, just before
    ''' insertLink reads it.
    ''' </summary>
    Private msUrl As String
    ''' <summary>
    ''' Operation name from the "OpType" form field; it picks the branch in Page_Load and, in
    ''' removePicFromXMl, whether case_pic or case_link is used.
    ''' </summary>
    Private msOpType As String
    Private DBPub As ESCommon.DBPub = New DBPubClass
    ''' <summary>
    ''' Database accessor taken from the session connection in Page_Load; every insert and delete in
    ''' this page goes through it.
    ''' </summary>
    Private m_oDba As IDBAccessor



    ''' <summary>
    ''' Filled by Page_Load from ExtraParas, which has the form "name|sheet-row-col": the part
    ''' before the bar, the split position list, and the sheet number shifted to one-based.
    ''' </summary>
    Private sRandomFileName, sArray() As String, sSheetNo As String
    Private lR As Integer, lC As Integer
    Private sFldId As String

    ''' <summary>
    ''' Value of the first posted form field; deleteFile uses it as the file name to remove under
    ''' the chart folder.
    ''' </summary>
    Private fileName As String
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load



        ' On the first request only, bind the page so language-dependent text is filled from the
        ' resource manager, when one is set.
        If Not IsPostBack Then
            '改变语言时页面自动变化

            If mRm Is Nothing = False Then
                Page.DataBind()
            End If
        End If
        ' Without a "conn" session entry there is no database access, so the client is told and
        ' the upload is cancelled before anything else runs.
        If Session.Item("conn") Is Nothing Then
            errWindow.innerScript(Me, "feedback(""" & mRm.GetString("S00272") & """);" & "cancelUpload();", "JavaScript", "showMsgClientScript", True, 0)
            Exit Sub
        End If
        m_oDba = thisConn.localDba
        ' The book key arrives in query string "k" on the first request and is kept in ViewState,
        ' so later postbacks still carry it.
        If IsPostBack = False Then
            ViewState("thisBookKey") = Request.QueryString("k")
        End If
        msOpType = Request.Form("OpType")

        ' With no OpType posted there is nothing to process, as when the page is first shown.
        If msOpType Is Nothing Then Exit Sub
        fileName = Request.Form.Item(0)
        ' Delete requests send ExtraParas in the form body; it overrides the hidden field so the
        ' parse below sees the target cell.
        If (msOpType = "DeleteFile" Or msOpType = "DeleteImage" Or msOpType = "DeleteLink") Then
            If Request.Form("ExtraParas") IsNot Nothing Then
                ExtraParas.Value = Request.Form("ExtraParas")
            End If
        End If
        ' ExtraParas must hold a bar and three dash-separated parts, otherwise the indexing below
        ' throws.
        sRandomFileName = ExtraParas.Value.Split("|"c)(0)
        sArray = ExtraParas.Value.Split("|"c)(1).Split("-"c)
        ' The string part is converted and incremented, so "abc|0-3-5" gives sSheetNo "1", lR 3
        ' and lC 5.
        sSheetNo = sArray(0) + 1
        lR = sArray(1)
        lC = sArray(2)
        sFldId = hidFldId.Value

        If (msOpType = "InsertFile" Or msOpType = "InsertImage") Then
            insertFile()

        ElseIf (msOpType = "DeleteFile" Or msOpType = "DeleteImage" Or msOpType = "DeleteLink") Then
            deleteFile()

        ElseIf (msOpType = "InsertLink") Then
            msUrl = Request.Form("hidUrl")

            insertLink()

        End If
    End Sub

    Private Function insertLink() As Boolean
        Dim sFileName As String
        ' The client is told about the link before the row is written.
        Dim sCellType As String = "<script type='text/javascript' language=""javascript"">"
        Dim sDisplay As String = ""
        sFileName = msUrl
        sCellType += "feedback("""", """ & HttpUtility.JavaScriptStringEncode(sRandomFileName) & """, """ & msOpType & """, """ & HttpUtility.JavaScriptStringEncode(sFileName) & """);"
        sCellType += "<" + "/script>"
        ClientScript.RegisterStartupScript(Me.GetType(), "upload_notifier", sCellType)

        ' Slots 1 to 12 are filled and slot 0 is left unset; the same layout is used by every
        ' insert and delete in this page.
        Dim camColValue(12) As ESCommon.CESType_dbCol
        DBPub.SetDbCol(camColValue(1), ViewState.Item("thisBookKey"), "kk", CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(camColValue(2), sRandomFileName, "no", CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(camColValue(3), 1, "state", CESEnum_DataType.Number, False, "=", False, False)
        DBPub.SetDbCol(camColValue(4), sRandomFileName, "name", CESEnum_DataType.String, False, "=", False, False)
        ' "@URL" in the type column marks the row as a link rather than a stored file, and path
        ' stays empty because nothing is saved on disk.
        DBPub.SetDbCol(camColValue(5), "@URL", "type", CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(camColValue(6), sDisplay, "path", CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(camColValue(7), sFldId, "rtfId", CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(camColValue(8), sSheetNo, "sh", CESEnum_DataType.Number, False, "=", False, False)
        DBPub.SetDbCol(camColValue(9), lR, "r", CESEnum_DataType.Number, False, "=", False, False)
        DBPub.SetDbCol(camColValue(10), lC, "c", CESEnum_DataType.Number, False, "=", False, False)
        DBPub.SetDbCol(camColValue(11), sFileName, "display", CESEnum_DataType.String, False, "=", False, False)

        DBPub.SetDbCol(camColValue(12), sFileName, "fileName", CESEnum_DataType.String, False, "=", False, False)

        m_oDba.InsertTable("case_link", camColValue, "", "", 1)
    End Function
    Private Function deleteFile() As Boolean
        Dim param As Hashtable
        Dim s As String = "{isOk:false,errNum:-29,errMsg:'error'}"
        Dim filePath
        ' The cell's database row is removed first, then the file; the table comes from msOpType,
        ' so DeleteImage targets case_pic and the others case_link.
        removePicFromXMl(sSheetNo, lR, lC, sFldId)
        filePath = Path.Combine(Server.MapPath(".."), "chart", fileName)
        Try
            ' The delete only happens when the resolved path stays under the chart folder; any
            ' error while deleting is ignored, so the reply below is sent either way.
            If IsInsideFolder(Path.Combine(Server.MapPath(".."), "chart"), filePath) Then
                System.IO.File.Delete(filePath)
            End If
        Catch ex As Exception

        End Try

        ' The reply is always {isOk:true}, echoing the request's xh-id header, and the response is
        ' then ended.
        param = New Hashtable
        param.Add("isOk", True)
        s = JsonTools.toJson(param, False)

        Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
        Response.Write(s)
        Response.Flush()
        Response.End()
        Response.Close()


    End Function
    Private Function insertFile() As Boolean
        Dim bError As Boolean = False
        Dim sCellType As String = "<script type='text/javascript' language=""javascript"">"
        Dim sFilePath As String = String.Empty
        Dim sExt As String = String.Empty
        Dim sFileName As String = String.Empty
        If File1.PostedFile Is Nothing = False AndAlso _
            File1.PostedFile.ContentLength > 0 Then
            Try
                ' Only the part after the last backslash is kept, so a full client path such as
                ' "C:\docs\a.pdf" becomes "a.pdf".
                Dim arrFullName() As String = Split(File1.PostedFile.FileName, "\")
                sFileName = arrFullName(arrFullName.Length - 1)
                ' InStrRev gives 0 when there is no dot, so "report.pdf" yields "pdf" while
                ' "README" yields the whole name "README".
                sExt = Mid$(sFileName, InStrRev(sFileName, ".") + 1)
                ' The random prefix lets files with the same original name live side by side in
                ' the chart folder.
                Dim sNewFileName As String = sRandomFileName & "_" & sFileName
                sFilePath = Path.Combine(Server.MapPath(".."), "chart", sNewFileName)
                ' A name that resolves outside the chart folder is refused with an error message
                ' and is not saved.
                If Not IsInsideFolder(Path.Combine(Server.MapPath(".."), "chart"), sFilePath) Then
                    sCellType += "feedback(""" & mRm.GetString("S00270") & """);"
                    bError = True
                Else
                    File1.PostedFile.SaveAs(sFilePath)
                End If
                ' The first branch is empty because the error message has already been added; only
                ' a file confirmed on disk is reported to the client as a success.
                If bError Then
                ElseIf File.Exists(sFilePath) Then
                    ' When the LinkURLEncode setting is missing or "1", the stored name is
                    ' URL-escaped for the client; any other value sends it JavaScript-encoded.
                    If ConfigurationManager.AppSettings.Item("LinkURLEncode") Is Nothing OrElse ConfigurationManager.AppSettings.Item("LinkURLEncode") = "1" Then
                        sCellType += "feedback("""", """ & Uri.EscapeDataString(sNewFileName) & """, """ & msOpType & """,""" & HttpUtility.JavaScriptStringEncode(sFileName) & """);"
                    Else
                        sCellType += "feedback("""", """ & HttpUtility.JavaScriptStringEncode(sNewFileName) & """, """ & msOpType & """,""" & HttpUtility.JavaScriptStringEncode(sFileName) & """);"
                    End If
                Else
                    sCellType += "feedback(""" & mRm.GetString("S00270") & """);"
                    bError = True
                End If

            Catch Ex As Exception
                sCellType += "feedback(""" & mRm.GetString("S00270") & ": " & HttpUtility.JavaScriptStringEncode(Ex.Message) & """);"
                bError = True
            End Try
        Else
            sCellType += "feedback(""" & mRm.GetString("S00270") & """);"
            bError = True
        End If
        ' The script is registered on every path, so the client always gets either the new name or
        ' an error message.
        sCellType += "<" + "/script>"
        ClientScript.RegisterStartupScript(Me.GetType(), "upload_notifier", sCellType)
        ' On any error, return before touching the database, so no row is removed or added.
        If bError = True Then
            Return False
        End If
        '先删除
        removePicFromXMl(sSheetNo, lR, lC, sFldId)
        ' Images go to case_pic with ten columns; files go to case_link with two more, display and
        ' fileName, both set to the original name.
        If msOpType = "InsertImage" Then
            Dim camColValue(10) As ESCommon.CESType_dbCol

            DBPub.SetDbCol(camColValue(1), ViewState.Item("thisBookKey"), "kk", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(2), sRandomFileName, "no", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(3), 1, "state", CESEnum_DataType.Number, False, "=", False, False)
            DBPub.SetDbCol(camColValue(4), sRandomFileName, "name", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(5), "." & sExt, "type", CESEnum_DataType.String, False, "=", False, False)

            DBPub.SetDbCol(camColValue(6), sFilePath, "path", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(7), sFldId, "rtfId", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(8), sSheetNo, "sh", CESEnum_DataType.Number, False, "=", False, False)
            DBPub.SetDbCol(camColValue(9), lR, "r", CESEnum_DataType.Number, False, "=", False, False)
            DBPub.SetDbCol(camColValue(10), lC, "c", CESEnum_DataType.Number, False, "=", False, False)
            m_oDba.InsertTable("case_pic", camColValue, "", "", 1)
        ElseIf msOpType = "InsertFile" Then

            Dim camColValue(12) As ESCommon.CESType_dbCol

            DBPub.SetDbCol(camColValue(1), ViewState.Item("thisBookKey"), "kk", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(2), sRandomFileName, "no", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(3), 1, "state", CESEnum_DataType.Number, False, "=", False, False)
            DBPub.SetDbCol(camColValue(4), sRandomFileName, "name", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(5), "." & sExt, "type", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(6), sFilePath, "path", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(7), sFldId, "rtfId", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(8), sSheetNo, "sh", CESEnum_DataType.Number, False, "=", False, False)
            DBPub.SetDbCol(camColValue(9), lR, "r", CESEnum_DataType.Number, False, "=", False, False)
            DBPub.SetDbCol(camColValue(10), lC, "c", CESEnum_DataType.Number, False, "=", False, False)
            DBPub.SetDbCol(camColValue(11), sFileName, "display", CESEnum_DataType.String, False, "=", False, False)
            DBPub.SetDbCol(camColValue(12), sFileName, "fileName", CESEnum_DataType.String, False, "=", False, False)
            m_oDba.InsertTable("case_link", camColValue, "", "", 1)

        End If
        Return True
    End Function
    ''' <summary>
    ''' The base gets exactly one trailing separator, so "C:\site\chart" becomes "C:\site\chart\"; a
    ''' candidate "C:\site\chart\..\web.config" resolves to "C:\site\web.config" and fails the
    ''' prefix test, while the base folder itself fails the length test. The comparison ignores
    ''' case.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseDir As String, ByVal candidate As String) As Boolean
        Dim sBase As String = Path.GetFullPath(baseDir).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim sFull As String = Path.GetFullPath(candidate)
        Return sFull.Length > sBase.Length AndAlso sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function
    Private Sub removePicFromXMl(ByVal sheetNo As String, ByVal r As Integer, ByVal c As Integer, ByVal fldId As String)

        Dim bIsImage As Integer
        ' Only the image operations use case_pic; InsertFile, DeleteFile and DeleteLink use
        ' case_link.
        If (msOpType = "InsertImage") Or (msOpType = "DeleteImage") Then
            bIsImage = 1
        Else
            bIsImage = 0
        End If

        Dim sTable As String
        sTable = IIf(bIsImage, "case_pic", "case_link")
        Dim camColValue(5) As ESCommon.CESType_dbCol

        ' Rows are matched on book key, sheet, row, column and field id together, so only the
        ' entry for that one cell is deleted.
        DBPub.SetDbCol(camColValue(1), ViewState.Item("thisBookKey"), "kk", CESEnum_DataType.String, False, "=", False, False)
        DBPub.SetDbCol(camColValue(2), sheetNo, "sh", CESEnum_DataType.Number, False, "=", False, False)
        DBPub.SetDbCol(camColValue(3), r, "r", CESEnum_DataType.Number, False, "=", False, False)
        DBPub.SetDbCol(camColValue(4), c, "c", CESEnum_DataType.Number, False, "=", False, False)
        DBPub.SetDbCol(camColValue(5), fldId, "rtfId", CESEnum_DataType.String, False, "=", False, False)
        m_oDba.DeleteTable(sTable, camColValue, "", "", 1)
    End Sub
    
End Class
