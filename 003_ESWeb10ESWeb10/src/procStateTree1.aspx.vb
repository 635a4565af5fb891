Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Xml
''' <summary>
''' 客户端案件流转页面树控件展开时，获取下一级节点的数据
''' </summary>
''' <remarks>
''' </remarks>
Partial Public Class ProcStateTree1
    Inherits ESBasePage

    ''' <summary>
    ''' The page fetches the schedule of the work item named by "wiId" and writes it to the client
    ''' as JSON.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oProcInst As ESCore.ESProcInst
        Dim thistime As String
        Dim sXml As String
        Dim oSchXd As XmlDocument
        Dim oSchRoot As XmlElement
        Dim wiid As String = Request.QueryString("wiId")
        ' A missing wiId, a failed getSchedule or schedule text that isn't XML each produce an
        ' empty response rather than an error.
        If wiid Is Nothing Then
            Response.Write("")
            Exit Sub
        End If

        oProcInst = New ESCore.ESProcInst
        sXml = ""
        oProcInst.connect(Me.thisConn.m_state, "")
        thistime = ""
        If oProcInst.getSchedule(wiid, sXml, thistime, 1) = False Then
            Response.Write("")
            Exit Sub
        End If
        oProcInst = Nothing
        oSchXd = New XmlDocument
        Try
            oSchXd.LoadXml(sXml)
        Catch xmlex As XmlException
            Response.Write("")
            Exit Sub
        End Try

        oSchRoot = oSchXd.DocumentElement
        ' The schedule XML root is converted to JSON by publicCls.Xml2Json before it is written.
        Response.Write(publicCls.Xml2Json(oSchRoot, False))

    End Sub
End Class
