Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports ESCal10
Imports System
Imports System.Xml
Imports ESWeb10.ESWeb10.inc


Public Class newCaseByXl
    Inherits ESBasePage


    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//
    '// 使用系统页面布局运行Excel打开案件
    '// 接受布局页面提交的单个表单数据，做简单数据处理，返回给布局处理后台代码
    '//

    Private mhBookDatas As Hashtable '和session("bookDatas")相同

    ''' <summary>
    ''' The session's book table is cached here so that Page_Load can check the "k" key against it.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        If Session("bookDatas") IsNot Nothing Then
            mhBookDatas = Session("bookDatas")
        End If
    End Sub

    Private m_oBook As WebBook
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oCalculator As Calculator
        Dim hsbeReturn As Hashtable = New Hashtable
        Dim thisBook As BaseBook
        Dim oTsXE As Xml.XmlElement
        Dim thisBookKey As String
        Dim thisBookXml As String
        Dim thisFsXml As String
        Dim thisBookUrl As String
        Dim tmpId As String
        ' This is a default reply. Every path that writes a reply builds its own JSON from
        ' hsbeReturn instead.
        Dim oJsonStr As String = "{isOk:false,errNum:-2,errMsg:'error'}"
        ' Without a connection in the session, an error JSON is returned. Response.End stops the
        ' page, so no book is created.
        If Session("conn") Is Nothing Then
            hsbeReturn.Add("isOk", False)
            hsbeReturn.Add("errNum", -2)
            hsbeReturn.Add("errMsg", mRm.GetString("S00272"))
            oJsonStr = JsonTools.toJson(hsbeReturn, False)
            Me.Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
            Me.Response.Write(oJsonStr)
            Me.Response.Flush()
            Me.Response.End()
            Me.Response.Close()
        End If
        ' When the request names a book already held in the session, that book goes through
        ' EsWebCore.checkInAtLeave before the new one replaces it in the client.
        If Request.QueryString("k").Trim() <> "" AndAlso Me.mhBookDatas IsNot Nothing AndAlso Me.mhBookDatas.ContainsKey(Request.QueryString("k").Trim()) Then
            EsWebCore.checkInAtLeave(Me, Request.QueryString("k").Trim(), True, False)
        End If
        'Session中没有可以判断是否有session或者session超时
        tmpId = Request.Form("TmpID").Trim
        ' An empty TmpID ends the handler without writing any JSON reply.
        If tmpId = "" Then
            '表单格式不对
            Exit Sub
        End If

        m_oBook = New WebBook(thisConn, thisConn.localDba)
        ' A new book is built from template tmpId. Any non-zero errNumber left on m_oBook is sent
        ' back with errDesc as the error reply.
        thisBook = m_oBook.NewBook(New BookProp(False, tmpId, "", "", False), 0, "", "", Nothing, False)
        If m_oBook.errNumber <> 0 Then
            hsbeReturn.Add("isOk", False)
            hsbeReturn.Add("errNum", m_oBook.errNumber)
            hsbeReturn.Add("errMsg", m_oBook.errDesc)
            oJsonStr = JsonTools.toJson(hsbeReturn, False)
            Me.Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
            Me.Response.Write(oJsonStr)
            Me.Response.Flush()
            Me.Response.End()
            Me.Response.Close()
            Exit Sub
        End If

        ' kk is returned as "k". preSaveByXl later uses that key to find this book in the
        ' session's bookDatas table.
        thisBookKey = thisBook.BookProp.kk

        '向前台返回的数据中添加一些数据，这样没有参与后续的计算。
        thisBookXml = thisBook.moTpRoot.OuterXml
        ' Only the "ts" child of the template root is sent to the client, not the whole template.
        oTsXE = thisBook.moTpRoot.SelectSingleNode("ts")
        EsWebCore.SaveBookToSession(Me, thisBook)

        oCalculator = New Calculator
        ' Both payloads are encrypted with Calculator.EncryptMessage. preSaveByXl reverses this
        ' with DecryptMessage and the same key argument when the client posts the data back.
        thisBookXml = oCalculator.EncryptMessage(oTsXE.OuterXml, "YOUR_TPXML_KEY")
        thisFsXml = oCalculator.EncryptMessage(thisBook.makeRcXml(Nothing, True, False, False, False, -1, Nothing, False, -1, Nothing), "YOUR_TPXML_KEY")
        oCalculator = Nothing

        ' url1 tells the client where to save next. For example, tmpId "T1" and WiId "9" give
        ' "presave.aspx?repref=T1&aepUrl=saveByXl.aspx&wiId=9".
        thisBookUrl = "presave.aspx?repref=" & tmpId & "&aepUrl=saveByXl.aspx&wiId=" & thisBook.BookProp.WiId

        hsbeReturn.Add("isOk", True)
        hsbeReturn.Add("k", thisBookKey)
        hsbeReturn.Add("BookXml", thisBookXml)
        hsbeReturn.Add("FsXml", thisFsXml)
        hsbeReturn.Add("url1", thisBookUrl)
        oJsonStr = JsonTools.toJson(hsbeReturn, False)
        ' The xh-id header is derived from the request headers by mainfunc.getXHID and is attached
        ' before the JSON is written.
        Me.Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
        Me.Response.Write(oJsonStr)
        Me.Response.Flush()
        Me.Response.End()
        Me.Response.Close()
        Return
    End Sub


End Class
