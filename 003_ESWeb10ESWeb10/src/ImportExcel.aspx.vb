Imports ESWeb10.ESWeb10.inc

Public Class ImportExcel
    Inherits ESBasePage
#Region " Web 窗体设计器生成的代码 "
    Dim mhBookDatas As Hashtable

    ''' <summary>
    ''' Builds a read-only book, either restored from session data under the sKK token or newly
    ''' opened from the template and case ids, then returns as JSON the encrypted template, case and
    ''' old-template XML, the report name, fill date, filter user and chart image file names.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Dim jsonTable As Hashtable = New Hashtable()
        Dim jsonStr As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        ' Writes the not-logged-in JSON error and ends the response, so the lines below do not run
        ' for this request.
        If Session("conn") Is Nothing Then
            jsonTable.Add("isOk", False)
            jsonTable.Add("errNum", -2)
            jsonTable.Add("errMsg", mRm.GetString("S00272"))
            jsonStr = JsonTools.toJson(jsonTable, False)
            Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
            Response.Write(jsonStr)
            Response.Flush()
            Response.End()
            Response.Close()
        End If

        Dim sRCID As String, oRs As ESCore.ESRepCase, sRTId, sRtName As String
        sRCID = Request("sRcid").Trim()
        sRTId = Request("sRtId").Trim()
        Dim sFlag As String = Request("sFlag").Trim()
        Dim sKKToken As String = Request("sKK").Trim()
        Dim sRcSpec As String
        Dim sTpSpec As String
        Dim sTpSpecold As String
        Dim oBook As BaseBook

        Dim wbSet As New WebBook(thisConn, thisConn.localDba)
        ' Restoring from a token reads the session "bookDatas" table; a template root built from
        ' the template id alone is kept as moTpRootOld, so tpspecold reflects that template rather
        ' than the restored book's.
        If sKKToken <> "" Then
            Dim oTpRoot As System.Xml.XmlElement
            Dim hsBookDatas As Hashtable = Session("bookDatas")


            Dim ooKey As New BookProp(False, sRTId, "", "", False)
            ooKey.IsReadOnly = True
            Dim KRcRoot As System.Xml.XmlElement = Nothing

            wbSet.MakeTpRoot(oTpRoot, ooKey)
            oBook = wbSet.loadFromSession(hsBookDatas.Item(sKKToken))
            If oBook IsNot Nothing Then oBook.moTpRootOld = oTpRoot
        Else
            ' Without a token the book is opened from the template id and case id as a new
            ' read-only book.
            Dim ooKey As New BookProp(False, sRTId, sRCID, "", False)
            ooKey.IsReadOnly = True
            oBook = wbSet.NewBook(ooKey, 0, "", "", Nothing, False)
        End If

        ' Load errors are reported with the keys errDesc and errNum, not errMsg as in the session
        ' error.
        If wbSet.errNumber Then
            ErrWindow.errDebug(Me, wbSet.errNumber, wbSet.errDesc, True)
            jsonTable.Add("isOk", False)
            jsonTable.Add("errDesc", wbSet.errDesc)
            jsonTable.Add("errNum", wbSet.errNumber)
            jsonStr = JsonTools.toJson(jsonTable, False)
            Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
            Response.Write(jsonStr)
            Response.Flush()
            Response.End()
            Response.Close()
            wbSet = Nothing
            Exit Sub
        End If

        Dim vCal As New ESCal10.Calculator

        sTpSpec = vCal.EncryptMessage(oBook.moTpRoot.OuterXml, "TEMPLATE_KEY_PLACEHOLDER")
        sRcSpec = vCal.EncryptMessage(oBook.makeRcXml(Nothing, True, False, False, False, -1, Nothing, False, -1, Nothing), "CASE_KEY_PLACEHOLDER")
        '原来的模版,必须是原有的!,
        If oBook.moTpRootOld Is Nothing Then
            ' With no old template the current one is sent as well, so tpspecold is always present
            ' in the reply.
            sTpSpecold = vCal.EncryptMessage(oBook.moTpRoot.OuterXml, "TEMPLATE_KEY_PLACEHOLDER")
        Else
            sTpSpecold = vCal.EncryptMessage(oBook.moTpRootOld.OuterXml, "TEMPLATE_KEY_PLACEHOLDER")
        End If

        vCal = Nothing
        oRs = New ESCore.ESRepCase
        oRs.connect(thisConn.m_state)
        ' The case record supplies the default fill date and fill user.
        oRs.GetOne(sRCID)

        With oBook.BookProp
            ' A missing report name is sent as an empty string.
            sRtName = IIf(.RtName = Nothing, "", oBook.BookProp.RtName)
        End With

        ' Dashes are stripped from the date text, so a dash-separated date becomes digits only.
        Dim fillDate As String = Replace(CStr(DateValue(oRs.fillDate)), "-", "")
        Dim sFilter As String = oRs.FillUser

        ' For flag "Q" the date and filter come from today and the logged-in user instead of the
        ' case record.
        If sFlag = "Q" Then
            fillDate = Replace(CStr(DateValue(Today())), "-", "")
            sFilter = thisConn.m_login.userName
        End If
        Dim sPath As String, sUrl As String
        ' The absolute page URL is rebuilt with the port left out only when it is 80.
        If Request.ServerVariables("SERVER_PORT") = "80" Then
            sUrl = If(Request.IsSecureConnection, "HTTPS://", "HTTP://") + Request.ServerVariables("SERVER_NAME") + Request.ServerVariables("URL")
        Else
            sUrl = If(Request.IsSecureConnection, "HTTPS://", "HTTP://") + Request.ServerVariables("SERVER_NAME") + ":" + Request.ServerVariables("SERVER_PORT") + Request.ServerVariables("URL")
        End If
        ' The URL is lowercased so the page path matches whatever its casing; the returned chart
        ' URL is therefore lowercase too.
        sPath = sUrl.ToLower.Replace("requesturl/importexcel.aspx", "chart/")

        '获取图像文件名
        Dim sFileNames As String = ""
        Dim xmlNodes As System.Xml.XmlNodeList
        Dim pFileName As String
        Dim iList As Integer
        Dim r1 As Integer
        Dim c1 As Integer

        ' Template fields with bt=6 are image cells; sh is a 1-based sheet number, hence the minus
        ' one, and r1 and c1 locate the cell whose "v" value is the base file name.
        xmlNodes = oBook.moTpRoot.SelectNodes("ts/t/f[@bt=6]")
        If xmlNodes.Count > 0 Then
            For iList = 0 To xmlNodes.Count - 1
                r1 = xmlNodes.Item(iList).Attributes("r1").Value
                c1 = xmlNodes.Item(iList).Attributes("c1").Value
                Dim sIndex As Integer = CInt(xmlNodes.Item(iList).Attributes("sh").Value)
                Dim item As Object = oBook.ArrV(sIndex - 1)(r1)(c1)
                pFileName = item.item("v")
                If pFileName <> "" Then
                    Dim ss As String = Server.MapPath("..//chart//")
                    ' Dir returns the first file in the chart folder with that base name and any
                    ' extension; names are joined with "|".
                    Dim fileName = Dir(ss & pFileName + ".*")
                    sFileNames = sFileNames & IIf(sFileNames = "", fileName, "|" & fileName)
                End If
            Next
        End If
        jsonTable.Add("fileNames", sFileNames)
        jsonTable.Add("serverUrl", sPath)
        jsonTable.Add("isOk", True)
        jsonTable.Add("tpspec", sTpSpec)
        jsonTable.Add("rcspec", sRcSpec)
        jsonTable.Add("tpspecold", sTpSpecold)
        jsonTable.Add("sName", sRtName)
        jsonTable.Add("sDate", fillDate)
        ' The filter key is included only when a user name is known.
        If sFilter <> "" Then
            jsonTable.Add("sFilter", sFilter)
        End If
        jsonStr = JsonTools.toJson(jsonTable, False)
        Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
        Response.Write(jsonStr)
        Response.Flush()
        Response.End()
        Response.Close()
    End Sub

#End Region

End Class
