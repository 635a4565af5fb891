Imports ESCore
Imports System.Collections
Imports System
''' <summary>
''' Records a print time for the report case named by the "rcId" query value and replies with JSON
''' holding isOk and, on failure, errNum and errMsg.
''' </summary>
Public Class afterPrint
    Inherits ESBasePage
    Private mbHasError As Boolean = False
    Private miErrNum As Integer = -1
    Private msErrMsg As String = "error"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then
            Dim sJson As String = "{isOk:false,errNum:-22,errMsg:'error'}"
            Dim p As New Hashtable
            ' Without a session connection, the reply is error 60 with a localized message.
            If Session("conn") Is Nothing Then
                mbHasError = True
                miErrNum = 60
                msErrMsg = mRm.GetString("S00272")
            Else
                Try
                    Dim sRcId As String = Request.QueryString("rcId")
                    Dim oRepCase As New ESRepCase
                    ' The report case object must be connected with the session connection state
                    ' before setPrintTime is called.
                    oRepCase.connect(thisConn.m_state)
                    oRepCase.setPrintTime(sRcId)
                Catch ex As Exception
                    mbHasError = True
                    ' Any exception from connecting or stamping the time is reported as -34 with
                    ' its message.
                    miErrNum = -34 'XReport_getFailReason
                    msErrMsg = ex.Message
                End Try
            End If
            p.Add("isOk", Not mbHasError)
            If mbHasError Then
                p.Add("errNum", miErrNum)
                p.Add("errMsg", msErrMsg)
            End If
            sJson = JsonTools.toJson(p, False)
            Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
            Me.Response.Write(sJson)
            Me.Response.Flush()
            Me.Response.End()
            Me.Response.Close()
        End If
    End Sub

End Class
