' Answers a request for FpMatch data about one cell of a session workbook and writes the result as
' JSON. Page_Init loads the session's book-data table, and Page_Load uses it with query key "k"
' and the posted table, row and column to find the field. Page_Load then settles the field's match
' scope, reads a target cell value when the scope needs one, and asks ESCore.ESM.GetFpTmp for user
' and template strings. The results go into an FpData. Any failure instead sets the three error
' fields, so the reply carries either fpData or errNum/errMsg, never both.
Imports ESWeb10.ESWeb10.inc
Partial Public Class getDataForFpMatch
    Inherits ESBasePage

#Region "私有类型"
    ''' <summary>
    ''' Shape of the "fpData" object in a successful reply; rtnTypeOnFpMatched is not set by the
    ''' constructor and so stays 0 until Page_Load assigns it.
    ''' </summary>
    Private Structure FpData
        Dim needMatchFp As Boolean

        Public rtnTypeOnFpMatched As Integer
        Public rtnOnFpMatched As String

        Public users As String
        Public fpTmps As String
        Public rtnOnFpMatchFail As String

        ''' <summary>
        ''' The Boolean argument is ignored, since VB structures cannot declare a parameterless
        ''' constructor; it sets every string to "" so ToHash never emits Nothing for an unfilled
        ''' reply.
        ''' </summary>
        Public Sub New(ByVal unused As Boolean)
            needMatchFp = False
            rtnOnFpMatched = ""
            users = ""
            fpTmps = ""
            rtnOnFpMatchFail = ""
        End Sub
        ''' <summary>
        ''' Hash keys repeat the field names exactly; they become the property names inside "fpData"
        ''' in the JSON.
        ''' </summary>
        Public Function ToHash() As Hashtable
            Dim t As New Hashtable
            t.Add("needMatchFp", needMatchFp)
            t.Add("rtnTypeOnFpMatched", rtnTypeOnFpMatched)
            t.Add("rtnOnFpMatched", rtnOnFpMatched)
            t.Add("users", users)
            t.Add("fpTmps", Me.fpTmps)
            t.Add("rtnOnFpMatchFail", Me.rtnOnFpMatchFail)
            Return t
        End Function
    End Structure
#End Region

    ''' <summary>
    ''' Error defaults, replaced by the session check (64) or by the catch block (-107) and read
    ''' when the reply is built.
    ''' </summary>
    Private mbHasError As Boolean = False
    Private miErrNum As Integer = -1
    Private msErrMsg As String = "error"

    Private mArrV As ArrayList

    Private thisBookData As BookData, thisBookKey As String
    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' Init runs before Load, so the book-data table keyed by book key is in place when Page_Load
    ''' indexes it.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        mhBookDatas = Session("bookDatas")
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim matchData As New FpData(False)
        If Session("conn") Is Nothing Then
            mbHasError = True
            miErrNum = 64
            msErrMsg = mRm.GetString("S00272")
        Else
            Try

                thisBookKey = Request.QueryString("k")
                thisBookData = mhBookDatas(thisBookKey)
                Dim thisBook As BaseBook = New BaseBook(thisConn, mhBookDatas(thisBookKey), False, Nothing, False)
                Dim strDatas As String, c As Integer, R As Integer, t As Integer
                strDatas = Request.Form("data") 'csv格式
                mArrV = mainfunc.joinClnArrvToSession(strDatas, Page, thisBookKey, False)
                ' The posted table number is offset by one before lookup, e.g. t=0 gives table 1;
                ' CDbl first lets a text like "0.0" convert.
                t = CInt(CDbl(Request.Form("t")) + 1) '表序号
                R = CInt(Request.Form("r")) '第一行从0开始
                c = CInt(Request.Form("c"))
                Dim field As xlField
                field = thisBook.GetFldWithPosition(t, R, c)
                Dim bkp As BookProp
                bkp = thisBook.BookProp
                ' With no workflow (wftId 0), the owner-act scope is widened to all. This also
                ' changes the scope test just below and what GetFpTmp is handed.
                If Val(bkp.wftId) = 0 Then   '模板功能
                    If field.ScopeOfFpMatch = ESCore.CESEnum_ScopeOfFpMatch.FpMatchOwnerAct Then
                        field.ScopeOfFpMatch = ESCore.CESEnum_ScopeOfFpMatch.FpMatchAll
                    End If
                End If
                ' The ESCore field matching the located field, found by its table's and its own
                ' local names; it is what GetFpTmp receives.
                Dim fld As ESCore.ESxlField = CType(CType(thisBook.EsTables.Item(field.Parent.LocalName), ESCore.ESxlTable).Fields.Item(field.LocalName), ESCore.ESxlField)
                fld.ScopeOfFpMatch = field.ScopeOfFpMatch ' GetFpTmp reads the scope as widened above
                Dim trgStrValue As String = ""
                ' With FpMatchSpecValue the match needs a value read from the field named by
                ' RtfIdForFpMatch; a missing field is an error.
                If field.ScopeOfFpMatch = ESCore.CESEnum_ScopeOfFpMatch.FpMatchSpecValue Then
                    Dim f As xlField = thisBook.Tables.GetFld(field.RtfIdForFpMatch)
                    If f Is Nothing Then
                        Throw New Exception(Resources.res.S01020)
                    End If
                    Dim tbl As xlTable = CType(f.Parent, xlTable)
                    Dim rTrg As Long, cTrg As Long
                    ' The target cell depends on table style: Horizon uses the field's own r1,c1;
                    ' Vertical takes the requested row with the field's column (R=5, c1=3 gives
                    ' 5,3); Simple takes the field's row with the requested column. Any other
                    ' style is an error.
                    With f.rng
                        If tbl.Style = ESCore.CESEnum_TabStyle.TabStyle_Horizon Then
                            rTrg = .r1
                            cTrg = .c1
                        ElseIf tbl.Style = ESCore.CESEnum_TabStyle.TabStyle_Vertical Then
                            rTrg = R
                            cTrg = .c1
                        ElseIf tbl.Style = ESCore.CESEnum_TabStyle.TabStyle_Simple Then
                            rTrg = .r1
                            cTrg = c
                        Else
                            Throw New Exception(PubWeb.rmFunc(mRm.GetString("S24579"), f.FldName))
                        End If
                    End With
                    trgStrValue = thisBook.GetCellVal(tbl.SheetId - 1, rTrg, cTrg, "")
                    ' An empty target cell cannot be matched, so it is reported with the field's
                    ' name rather than passed on.
                    If Len(trgStrValue) = 0 Then
                        Throw New Exception(PubWeb.rmFunc(mRm.GetString("S24580"), f.FldName))
                    End If
                End If
                Dim usersArr As String
                Dim fpTmps As String
                usersArr = ""
                fpTmps = ""
                Dim M As ESCore.ESM
                M = New ESCore.ESM
                M.connect(thisConn.m_state, "", 1)
                ' usersArr and fpTmps are filled by the call; on failure the raised error is
                ' caught below, which keeps its message but reports errNum -107.
                If M.GetFpTmp(fld, bkp.IsNew, bkp.WiId, trgStrValue, usersArr, fpTmps) = False Then
                    Err.Raise(M.errNumber, , M.errDescription)
                End If

                matchData.needMatchFp = True
                matchData.rtnTypeOnFpMatched = field.RtnTypeOnFpMatched
                ' IIf turns a Nothing setting into "" so the reply always carries a string.
                matchData.rtnOnFpMatched = IIf(field.RtnOnFpMatched Is Nothing, "", field.RtnOnFpMatched) '用户选择器指定的字段号
                matchData.users = usersArr
                matchData.fpTmps = fpTmps
                matchData.rtnOnFpMatchFail = IIf(field.RtnOnFpMatchFail Is Nothing, "", field.RtnOnFpMatchFail)


            Catch ex As Exception
                mbHasError = True
                miErrNum = -107
                msErrMsg = ex.Message
            End Try
        End If
        Dim eStr As String = "{isOk:false,errNum:-29,errMsg:'error'}"
        Dim oHash As New Hashtable       '转为Json格式输出
        oHash.Add("isOk", Not (mbHasError))
        If mbHasError Then
            oHash.Add("errNum", miErrNum)
            oHash.Add("errMsg", msErrMsg)
        Else
            oHash.Add("fpData", matchData.ToHash)
        End If
        ' The placeholder literal is always replaced by the serialised hash.
        eStr = JsonTools.toJson(oHash, False)
        ' The xh-id header carries a value mainfunc derives from the request headers.
        Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
        Response.Write(eStr)
        Response.Flush()
        Response.End()
        Response.Close()
    End Sub

End Class
