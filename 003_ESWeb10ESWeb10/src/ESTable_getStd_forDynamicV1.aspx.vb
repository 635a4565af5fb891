' Handles a posted request that evaluates one field's dynamic condition for a single cell and
' reports the matching standard. Page_Load first answers a session with no connection with an
' error, then rebuilds the book from session data merged with the client's posted data and finds
' the field by fid. It runs the field's condition through the rule agent with the replace
' variables bound to the cell at r and c, and uses the first returned value as a standard id. That
' id's standard name, mia and cell style are written as JSON, or the error text is written
' instead, with an xh-id header.
Imports ESBasic
Imports ESBasic.Helpers
Imports ESBasic.Logger
Imports ESBasic.Security
Imports ESCal.Defines
Imports ESEnum
Imports ESCommon
Imports ESCore
Imports ESWeb10.CellsHelper
Imports ESWeb10.ESWeb10.inc

'本页面，想charts中的dataSpec一样，直接 response.write(jsonstr) 
''' <summary>
''' Runs a field's dynamic rule for one cell and returns sn, s and mia as JSON.
''' </summary>
Public Class getStdInfo
    Inherits ESBasePage

    Private thisBookKey As String
    Private fid As String
    Private moBaseBook As BaseBook
    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' Error number for the no-connection, fallback and exception replies; rule agent failures
    ''' carry their own code.
    ''' </summary>
    Const ExceptionErrNo As Integer = -2
    Private Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        mhBookDatas = Session("bookDatas")
    End Sub


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim bNeedReturn As Boolean = False
        Dim hsRe As Hashtable
        Dim errCode As Integer = -1
        Dim newSt As Integer = -1
        Dim errMsg As String = "error"
        hsRe = New Hashtable
        ' Fallback reply, written by the Finally block if nothing replaces it.
        Dim ostrOK As String = "{isOk:false,errNum:" & ExceptionErrNo.ToString() & ",errMsg:'error'}"
        If Me.Session("conn") Is Nothing Then
            hsRe.Add("isOk", False)
            hsRe.Add("errNum", ExceptionErrNo)
            hsRe.Add("errMsg", mRm.GetString("S00272"))
            Dim json As String = JsonTools.toJson(hsRe, False)

            Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
            Me.Response.Write(json)
            Response.Flush()
            Me.Response.End()
            Me.Response.Close()
        End If


        Try
            thisBookKey = Me.Request.QueryString("k")

            fid = Request.Form("fid")
            Dim sJsvData As String = Request.Form("data")
            Dim t As Integer = CInt(Request.Form("t"))
            Dim lActiveR As Integer = CInt(Request.Form("r"))
            Dim lActiveC As Integer = CInt(Request.Form("c"))
            ' 获取数据
            moBaseBook = New BaseBook(thisConn, mhBookDatas(thisBookKey), False, Nothing, False)
            ' 更新动态数据
            moBaseBook.moArrV = joinClnArrvToSession(sJsvData, Page, thisBookKey, False)
            Dim fld As xlField = moBaseBook.Tables.GetFld(fid)
            Dim tbl As xlTable = fld.Parent
            Dim oRuleAgent As New ESRuleAgent
            oRuleAgent.connect(thisConn.m_state, thisConn.localDBKey)

            oRuleAgent.initForApply(moBaseBook.BookProp.RtId, thisConn.m_state.userId, moBaseBook.BookProp.RcId, moBaseBook.BookProp.kk, moBaseBook.BookProp.wftName, Nothing, Nothing)

            Dim RepVar As String
            Dim opCond As String = fld.opCondSpec
            Dim selRule As Rules = New Rules(moBaseBook)
            RepVar = oRuleAgent.getRepVar(opCond) '  "A4,1"
            ' Any table style other than horizontal counts as vertical.
            Dim bIsVert As Boolean = Not (tbl.Style = CESEnum_TabStyle.TabStyle_Hor)
            Dim targetRng As New xlRng
            ' Start and end are both (r, c), so the range covers exactly the active cell.
            targetRng.setRng(lActiveR, lActiveC, lActiveR, lActiveC, t)

            selRule.Rule_GetRepVar(RepVar, tbl.tabId, bIsVert, targetRng, True)

            ' Failures are reported through errNumber and errDescription rather than as
            ' exceptions, so they are checked here.
            Dim rs As IRecordset = oRuleAgent.ApplySimple(opCond, Nothing, Nothing, 0, 1, "", "", "", 0)
            If oRuleAgent.errNumber <> 0 Then
                bNeedReturn = True
                errCode = oRuleAgent.errNumber
                errMsg = oRuleAgent.errDescription
            Else
                Dim stdv As Integer
                ' No rows means id 0, which skips the lookup and returns an empty name, style 0
                ' and mia 0.
                If rs.RowCount = 0 Then
                    ' 没有获取到任何记录的话。
                    stdv = 0
                Else
                    ' 获取第一个值。
                    stdv = rs.Fields(0, 0)
                End If
                Dim stdName As String = "" 'nn
                Dim mia As Integer = 0
                Dim mdStyle As Integer = 0 'mmdd
                If stdv <> 0 Then
                    ' 先寻找对应的规范，以及所有选项。
                    EsWebCore.SetFldStdInfoOnDynamic(fld, stdv.ToString(), CESEnum_StdType.StdType_Txt)
                    ' An empty stdName after the lookup means no standard matched, and the
                    ' defaults stay.
                    If fld.stdName <> "" Then
                        ' 说明有对应的标准
                        mia = fld.StdMia
                        stdName = fld.stdName
                        mdStyle = ExcelView.stdType2TdStyle(fld.StdType)
                    End If

                End If
                ' sn joins the name and field id with a comma, e.g. ",F1" when no standard matched
                ' for field F1.
                hsRe.Add("sn", stdName & "," & fid)
                hsRe.Add("s", mdStyle)
                hsRe.Add("mia", mia)
            End If
            hsRe.Add("isOk", Not bNeedReturn)

            If bNeedReturn Then
                hsRe.Add("errNum", errCode)
                hsRe.Add("errMsg", "获取动态数据规范出错：<br/>" & errMsg)


            End If
            ostrOK = JsonTools.toJson(hsRe, False)

        Catch ex As Exception
            ' Built by hand, with the message passed through toJSON_execTranslate before it goes
            ' inside the quoted string.
            ostrOK = "{isOk:false,errNum:" & ExceptionErrNo.ToString() & ",errMsg:""获取动态数据规范出错：<br/>" & JsonTools.toJSON_execTranslate(ex.Message) & """}"
        Finally
            ' Runs on success and exception alike, so both paths end with this reply.
            Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))

            Me.Response.Write(ostrOK)
            Response.Flush()
            Me.Response.End()
            Me.Response.Close()
        End Try
    End Sub

End Class
