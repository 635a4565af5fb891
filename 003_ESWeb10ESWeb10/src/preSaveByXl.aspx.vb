Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports ESCal10
Imports System
Imports System.Xml
Imports ESWeb10.ESWeb10.inc

Public Class RequestUrl_preSaveByXl
    Inherits ESBasePage

    Private thisBookData As BookData
    Private thisBookKey As String
    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '//
    '// 使用系统页面布局运行Excel打开案件
    '// 接受布局页面提交的单个表单数据，做简单数据处理，返回给布局处理后台代码
    '// pagetype=1表示布局save区域保存，在客户端直接处理页面显示，这里不用处理任何页面元素
    '// res_op：1表单有数据改变；3交互计算和数据关联
    '// res_id
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Page_Load checks the session book, decrypts the posted book XML, writes it to the local
        ' database, applies the pre-save rules and replies with a JSON success flag.
        Dim oCalculator As Calculator

        Dim hsbeReturn As Hashtable = New Hashtable
        Dim thisBookXe As Xml.XmlElement
        Dim oPrcsSrcDom As Xml.XmlDocument
        Dim thisBookKey As String
        Dim resultXml As String
        Dim hsAllBook As Hashtable
        Dim oJsonStr As String

        '请求参数：k=BookKey kkey参数的值为Book.BookPron.key的值，和BookData.thisBook.key相同
        thisBookKey = Request.QueryString("k")
        hsAllBook = Session("bookDatas")
        ' The request fails with errNum 60 when there is no connection, no book table, or no book
        ' under the "k" key.
        If Session("conn") Is Nothing OrElse hsAllBook Is Nothing OrElse hsAllBook(thisBookKey) Is Nothing Then
            hsbeReturn.Add("isOk", False)
            hsbeReturn.Add("errNum", 60)
            hsbeReturn.Add("errMsg", mRm.GetString("S00272"))
            oJsonStr = JsonTools.toJson(hsbeReturn, False)
            Me.Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
            Me.Response.Write(oJsonStr)
            Me.Response.Flush()
            Me.Response.End()
            Me.Response.Close()
            Exit Sub
        End If
        thisBookData = hsAllBook(thisBookKey)

        oCalculator = New Calculator
        ' The posted "data" is decrypted with the same routine and key argument that newCaseByXl
        ' used to encrypt the book. LoadXml below throws if the result isn't well-formed XML.
        resultXml = oCalculator.DecryptMessage(Request.Form("data"), "YOUR_TPXML_KEY")
        oCalculator = Nothing

        oPrcsSrcDom = New Xml.XmlDocument
        oPrcsSrcDom.LoadXml(resultXml)
        thisBookXe = oPrcsSrcDom.DocumentElement

        ''保存页面数据称为缓存
        localDB.RcXml2LocalDB(thisBookXe, thisBookData.thisBook.RtId, thisBookKey, thisConn.localDba, thisConn.localDBKey, True)
        ' Rules run only after the posted data is stored, so they work on the saved values.
        applyRulesAtPreSave()
        hsbeReturn.Add("isOk", True)
        oJsonStr = JsonTools.toJson(hsbeReturn, False)
        Response.Write(oJsonStr)
        Response.Flush()
        Response.End()
        Response.Close()
    End Sub

    '20190408预缓存时需要对规则需求，增加一个默认为0的预缓存标识，代表预缓存时，只应用预缓存需要的规则，其他请求传入1，表示
    '应该所有可用的规则，包括预缓存时的规则。
    Private Sub applyRulesAtPreSave()
        ' The rule filter selects rules of the book's template, limited to its workflow template
        ' when wftId is numeric and above 0. The add operation is used for a new book and the edit
        ' operation otherwise.
        Dim conn As connInfo = CType(Session("conn"), connInfo)
        Dim oRules As ESCore.ESRules = New ESCore.ESRulesClass
        Dim rulesId As String = ""
        oRules.conn(conn.m_state)
        Dim oCols As New ESCore.CESType_FilterRule
        oCols.rtIds = Me.thisBookData.thisBook.RtId
        oCols.RuleType = ESCore.Enum_NodeTypeInfo.nodetype_rule
        If Val(Me.thisBookData.thisBook.wftId) > 0 Then
            oCols.wftId = Me.thisBookData.thisBook.wftId
        End If
        oCols.Op = IIf(Me.thisBookData.thisBook.IsNew = True, ESCore.Enum_esRuleOp.esroAdd, ESCore.Enum_esRuleOp.esroEidt)
        oRules.setFilter(oCols)
        ' Rule ids are gathered into one comma-separated string. Items are indexed from 1 to
        ' Count.
        If (oRules.GetAll(False)) Then
            For i = 1 To oRules.Count()
                PubWeb.f_appItemToList(oRules.Item(i).RuleId, rulesId, ",", True)
            Next
        End If
        ' With no matching rule, the method returns without rebuilding the book or saving it to
        ' the session again.
        If rulesId.Length = 0 Then
            Exit Sub
        End If
        ' A BaseBook is built over the session data. Its data is prepared with showDataOnOpenCase_
        ' before the rules are applied.
        Dim oBook As BaseBook = New BaseBook(conn, Me.thisBookData, False, Nothing, False)
        oBook.showDataOnOpenCase_(False)
        Dim oRule As Rules = New Rules
        oRule.Rule_Apply("manualApply", rulesId, Nothing, conn, Me.mRm, oBook, False, False, False, -1, -1, -1, -1, -1)
        ' Rule results are written back to the local database and then to the session, so later
        ' requests see them.
        oBook.xl_2_localDb()
        '运行过规则才需要保存bookdata
        EsWebCore.SaveBookToSession(Me, oBook)
    End Sub

End Class
