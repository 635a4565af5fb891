' Serves small client helper requests selected by the form field opType. getClientConfig returns
' settings, flush merges posted cell data into the session book named by query key "k", and
' setClientConfig answers with plain text. A missing session connection gets a JSON error with
' errNum 60, and any other opType gets an empty body.
Imports System.Text
Imports System.Web


Imports ESWeb10.ESWeb10.inc
''' <summary>
''' 获取客户端需要的一些东西 
''' </summary>
Public Class common
    Inherits ESBasePage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Response.End stops the request here, so the branches below run only with a connection.
        If (Me.Session("conn") Is Nothing) Then
            Dim oResult As New Hashtable
            oResult.Add("isOk", False)
            oResult.Add("errNum", 60)
            oResult.Add("errMsg", Me.mRm.GetString("S00272"))
            Dim sRet As String = JsonTools.toJson(oResult)
            Response.AppendHeader("xh-id", getXHID(Request.Headers))
            Response.Write(sRet)
            Response.Flush()
            Response.End()
            Response.Close()
        End If
        Dim sKey As String = Me.Request.QueryString("k")
        Dim sAction As String = Me.Request.Form("opType")
        ' Unlike the other replies, this one is written without the xh-id header.
        If sAction = "getClientConfig" Then
            Dim oResult As New Hashtable
            oResult.Add("isOk", True)
            oResult.Add("clientConfig", Me.getClientConfig())
            Me.Response.Write(JsonTools.toJson(oResult))
            Me.Response.Flush()
            Me.Response.End()
            Me.Response.Close()
            Return
        ElseIf sAction = "setClientConfig" Then
            '保存一些配置信息到客户端
            Me.Response.Write("Not implemented yet.")
            Return
        ElseIf sAction = "flush" Then
            Dim dataObj As Object = Request.Form("data")

            Dim oResult As New Hashtable
            Try
                ' Merge failures are reported as errNum 71 with the exception message.
                joinClnArrvToSession(dataObj, Me.Page, sKey)
            Catch ex As Exception
                oResult.Add("isOk", False)
                oResult.Add("errNum", 71)
                oResult.Add("errMsg", ex.Message)
                Dim sRet As String = JsonTools.toJson(oResult)
                Response.AppendHeader("xh-id", getXHID(Request.Headers))
                Response.Write(sRet)
                Response.Flush()
                Response.End()
                Response.Close()
                Return
            End Try

            oResult.Add("isOk", True)

            Dim sRet1 As String = JsonTools.toJson(oResult)
            Response.AppendHeader("xh-id", getXHID(Request.Headers))
            Response.Write(sRet1)
            Response.Flush()
            Response.End()
            Response.Close()
        End If
    End Sub

    ''' <summary>
    ''' 获取客户端配置信息
    ''' </summary>
    Private Function getClientConfig() As Hashtable
        Dim htRet As New Hashtable
        ' bufferSize defaults to 50. A BufferSize app setting is converted implicitly to Integer,
        ' so a non-numeric value throws.
        Dim iBufferSize As Integer = 50
        If System.Configuration.ConfigurationManager.AppSettings("BufferSize") IsNot Nothing Then
            iBufferSize = System.Configuration.ConfigurationManager.AppSettings("BufferSize")
        End If
        htRet.Add("bufferSize", iBufferSize)

        Return htRet
    End Function
End Class
