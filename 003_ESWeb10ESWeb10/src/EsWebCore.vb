' Shared helpers that link an ASP.NET session to the ESCore back end. login fills a connInfo,
' opens its local database and stores it in Session("conn"). Open workbooks live in a
' Session("bookDatas") Hashtable keyed by each book's kk. Leaving a book (checkInAtLeave) or
' logging out (logout) checks books back in through checkInBook, which releases workgroup items
' and auto-ids and then erases the book's rows from the local cache tables in one transaction.
' TerminateSession ends the server session and closes localDba, so it must run after every
' check-in that still needs localDba. The remaining functions read registry values, copy field
' standard settings and wrap case delete and undo calls, reporting failures through ByRef error
' fields.
Option Explicit On
Imports System.Web
Imports Microsoft.Win32
Imports ESCore
Imports Microsoft.VisualBasic.CallType
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Imports System.Collections.Generic
Imports System.Text

Public Class EsWebCore

    ''' <summary>
    ''' Returns the value named "version" read through GetReg, or an empty string when the key
    ''' cannot be opened.
    ''' </summary>
    Public Shared Function GetEsVersion() As String
        Return GetReg("version")
    End Function

    ''' <summary>
    ''' Reads one value from a fixed HKLM subkey opened read-only (the False argument). A missing
    ''' key or any exception yields "". A missing value name makes GetValue return Nothing, and that
    ''' Nothing is returned unchanged.
    ''' </summary>
    Public Shared Function GetReg(ByVal name As String) As String
        Dim esReg As RegistryKey
        GetReg = ""
        Try
            esReg = Registry.LocalMachine.OpenSubKey("Software\Cynoren\Excel Server\2010", False)
            If Not esReg Is Nothing Then
                GetReg = esReg.GetValue(name)
                esReg.Close()
            End If
            esReg = Nothing
        Catch ex As System.Exception
            GetReg = ""
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetReg but against a different subkey, with the same results for a missing
    ''' key, a missing value or an exception.
    ''' </summary>
    Public Shared Function GetReg_CAD(ByVal name As String) As String
        Dim esReg As RegistryKey
        GetReg_CAD = ""
        Try
            esReg = Registry.LocalMachine.OpenSubKey("Software\Cynoren\ES2012", False)
            If Not esReg Is Nothing Then
                GetReg_CAD = esReg.GetValue(name)
                esReg.Close()
            End If
            esReg = Nothing
        Catch ex As System.Exception
            GetReg_CAD = ""
        End Try
    End Function

    ''' <summary>
    ''' 登录后的原始化连结参数
    ''' </summary>
    Public Shared Sub login(ByRef thisConn As connInfo, ByVal addLog As Boolean, ByRef page As System.Web.UI.Page, Optional ByVal path As String = "")
        ' connCount starts at 1. addLogOnLogout records whether TerminateSession should later
        ' write a matching logout entry.
        thisConn.UserLoginName = thisConn.m_login.userLogin
        thisConn.connCount = 1
        thisConn.addLogOnLogout = addLog

        ' The accounting day is read once from the home component at login. HasWorkFlow is set to
        ' True unconditionally.
        Dim tmpHome As New ESSa10.ESHomeClass
        tmpHome.conn(thisConn.m_state)
        thisConn.AcctDay = tmpHome.acctDay
        thisConn.HasWorkFlow = True

        tmpHome = Nothing
        ' workDir drops one trailing backslash, so "D:\work\" becomes "D:\work". NewDB below still
        ' receives the path exactly as passed.
        thisConn.m_state.workDir = If(path.EndsWith("\"), path.Substring(0, path.Length - 1), path)
        ' NewDB runs before the connection is opened from the path built for localDBKey, and that
        ' connection is kept in thisConn.conn.
        localDB.NewDB(thisConn, path)
        thisConn.conn = New dhRichClient3.cConnection
        thisConn.conn.OpenDB((New ESCommon.DBPubClass).LocalDBPath(thisConn.localDBKey))

        ' A login entry is written only when addLog is True, through a separate ESMClass connected
        ' to the same state.
        If addLog = True Then
            Dim esmObj As New ESCore.ESMClass
            esmObj.connect(thisConn.m_state, "", 1)
            esmObj.AddLog(Global.ESWeb10.Resources.res.S00290 + " - " + Global.ESWeb10.Resources.res.S00020, Global.ESWeb10.Resources.res.S00020, ESCommon.CESEnum_AppNo.ES_STD, ESCommon.CESEnum_LogType.ES_LOG_NORMAL)
            esmObj = Nothing
        End If

        ' The connInfo goes into Session("conn") last, after every field above is set, because
        ' logout and checkInAtLeave look it up there.
        page.Session("conn") = thisConn
    End Sub

    ''' <summary>
    ''' 退出时清除session(及所有与该session有关的数据)
    ''' </summary>
    Public Shared Sub logout(ByRef page As ESBasePage)
        ' Without a stored connection or a server session id, nothing is checked in and the
        ' session is left as it is.
        If page.Session("conn") Is Nothing Then Exit Sub
        Dim thisConn As connInfo = page.Session("conn")
        If thisConn.m_state.sesId Is Nothing Then Exit Sub

        ' Each stored book is checked in with the default removal flag, which releases its
        ' workgroup items and erases its local cache rows. This must happen before
        ' TerminateSession, which closes the localDba that checkInBook uses.
        If (Not page.Session("bookDatas") Is Nothing) Then
            Dim hBookDatas As Hashtable
            hBookDatas = page.Session("bookDatas")
            If hBookDatas.Count > 0 Then
                Dim h As IEnumerator = hBookDatas.GetEnumerator
                Do While h.MoveNext
                    ' Enumerating a Hashtable yields DictionaryEntry items, so the BookData is
                    ' taken from each entry's value.
                    Dim ep As BookData = h.Current.value
                    checkInBook(thisConn, ep.thisBook)
                Loop
            End If
            page.Session("bookDatas") = Nothing
        End If

        ' Both Session("conn") and the page's thisConn are cleared, so neither the session nor
        ' this page keeps the terminated connection.
        TerminateSession(thisConn)
        page.Session("conn") = Nothing
        page.thisConn = Nothing
    End Sub

    ''' <summary>
    ''' 增加了签入到workgroup的操作
    ''' </summary>
    Public Shared Sub checkInBook(ByRef thisConn As connInfo, ByRef thisBook As BookProp, Optional ByVal removeBookFromSession As Boolean = True)
        ' Read-only books skip the workgroup check-in because wiId and rcId stay empty. Ids that
        ' are Nothing become "" so that the length test below works.
        Dim wiId As String = "", rcId As String = ""
        If Not thisBook.IsReadOnly Then
            wiId = thisBook.WiId
            rcId = thisBook.RcId

            If wiId Is Nothing Then wiId = ""
            If rcId Is Nothing Then rcId = ""
        End If
        ' When either id is set, the item is checked in and the auto-ids that this session holds
        ' for it are freed.
        If (wiId.Length > 0 Or rcId.Length > 0) Then
            Dim esmObj As ESM
            Dim eCaseID As ESStdAutoId

            esmObj = New ESM
            esmObj.connect(thisConn.m_state, "", 1)
            esmObj.CheckIn(rcId, wiId, Nothing, False)
            eCaseID = New ESStdAutoId
            eCaseID.conn(thisConn.m_state)
            eCaseID.FreeOrdered(rcId, wiId, thisConn.m_state.sesId, Nothing)
        End If

        ' With removeBookFromSession False the method stops here, and the book's local cache rows
        ' are kept.
        If removeBookFromSession = False Then
            Exit Sub
        End If

        ' All deletions run in one local transaction. Any exception rolls all of them back and is
        ' swallowed, so the caller sees no error.
        Try
            thisConn.localDba.BeginTrans()
            '擦除相应工作簿相关的本地数据
            Dim delTabStrs As String = "case_dd,case_dd_rf,case_dd_v,case_pic,case_link"
            Dim tbl As New ESxlTables
            tbl.GetAll(thisBook.RtId, thisConn.localDBKey, True)
            Dim cnt As Integer = tbl.Count
            Dim i As Integer
            For i = 1 To cnt
                ' Tables of style ES_RANK_GSN are stored as three local tables, so a table with Id
                ' 12 adds ",T12_0,T12_1,T12_2"; any other style adds ",T12". The loop runs 1-based
                ' over the tables of the book's rtId.
                If tbl.Item(i).style = CESEnum_TabStyle.ES_RANK_GSN Then
                    delTabStrs = delTabStrs & ",T" & tbl.Item(i).Id & "_0" '按关键字删除需要
                    delTabStrs = delTabStrs & ",T" & tbl.Item(i).Id & "_1" '按关键字删除需要
                    delTabStrs = delTabStrs & ",T" & tbl.Item(i).Id & "_2" '按关键字删除需要
                Else
                    delTabStrs = delTabStrs & ",T" & tbl.Item(i).Id
                End If

            Next
            f_delLocalTabBykk(delTabStrs, thisBook.kk, thisConn.localDba)
            thisConn.localDba.CommitTrans()
        Catch ex As System.Exception
            thisConn.localDba.RollbackTrans()
        End Try
    End Sub

    '本地缓存的所有表中，删除给定kk的记录
    Private Shared Sub f_delLocalTabBykk(ByVal tabNames As String, ByVal kk As String, ByRef conn As ESCommon.IDBAccessor)
        ' Issues one DELETE per comma-separated table name. Single quotes in kk are doubled so it
        ' stays one SQL literal: kk a'b becomes 'a''b'. An empty list does nothing.
        Dim arr() As String
        Dim j As Integer
        If Len(tabNames) = 0 Then Exit Sub
        arr = Split(tabNames, ",")
        For j = 0 To UBound(arr)
            conn.ExecSql("delete from " & arr(j) & " where kk='" & Replace(kk, "'", "''") & "'", Nothing, Nothing, False, 1)
        Next
    End Sub

    ''' <summary>
    ''' The server session is ended only when a session id exists. The logout log entry is written
    ''' only if login was called with addLog True.
    ''' </summary>
    Public Shared Sub TerminateSession(ByRef thisConn As connInfo)
        If thisConn.m_state.sesId Is Nothing Then Exit Sub
        Try
            Dim esmObj As New ESCore.ESMClass
            esmObj.connect(thisConn.m_state, "", 1)
            If thisConn.addLogOnLogout = True Then
                esmObj.AddLog(Global.ESWeb10.Resources.res.S00290 + " - " + Global.ESWeb10.Resources.res.S00211, Global.ESWeb10.Resources.res.S00210, ESCommon.CESEnum_AppNo.ES_STD, ESCommon.CESEnum_LogType.ES_LOG_NORMAL)
            End If
            esmObj.TerminateSession(thisConn.m_state.sesId)
            PubWeb.ReleaseComObject(esmObj)
        Catch ex As Exception
        Finally
            ' Whether or not the steps above succeeded, localDba is closed and cleared, and errors
            ' from closing it are ignored. After this, checkInBook can no longer use it for this
            ' connInfo.
            Try
                If Not thisConn.localDba Is Nothing Then
                    thisConn.localDba.CloseConn()
                    thisConn.localDba = Nothing
                End If
            Catch ex2 As Exception
            End Try
        End Try
        ' A garbage collection is forced after the COM object is released.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Page overload that forwards the page's session.
    ''' </summary>
    Public Shared Sub SaveBookToSession(ByRef page As System.Web.UI.Page, ByRef paraBaseBook As BaseBook)
        SaveBookToSession(page.Session, paraBaseBook)
    End Sub

    ''' <summary>
    ''' Stores a snapshot of the book, filled by toSession into a new BookData, under the book's kk.
    ''' Saving the same kk again replaces the earlier entry. The table is created on the first save
    ''' and then written back to the session.
    ''' </summary>
    Public Shared Sub SaveBookToSession(ByRef session As System.Web.SessionState.HttpSessionState, ByRef moBaseBook As BaseBook)
        Dim hBookDatas As Hashtable = session("bookDatas")
        Dim bkKey As String
        Dim ep As New BookData

        Call moBaseBook.toSession(ep)

        If hBookDatas Is Nothing Then hBookDatas = New Hashtable
        bkKey = moBaseBook.BookProp.kk

        If hBookDatas.ContainsKey(bkKey) Then
            hBookDatas(bkKey) = ep
        Else
            hBookDatas.Add(bkKey, ep)
        End If

        If Not (hBookDatas Is Nothing) Then
            session("bookDatas") = hBookDatas
        End If
    End Sub

    ''' <summary>
    ''' Copies the settings of one entry in the field's FldStdList onto an ESxlField. With
    ''' ES_STD_NONE, stdNameOrId is used as the list key; otherwise it is looked up by name within
    ''' that standard type. treeSeparateFill and multiSelList are numbers in the list and become
    ''' True when nonzero.
    ''' </summary>
    Public Shared Sub SetFldStdInfoOnDynamic(ByVal f As ESxlField, ByVal stdNameOrId As String, ByVal stdType As CESEnum_StdType)
        Dim rltStd As CesFldStdList
        If stdType = CESEnum_StdType.ES_STD_NONE Then
            rltStd = f.FldStdList.Item(stdNameOrId)
        Else
            rltStd = f.FldStdList.FindByName(stdNameOrId, stdType)
        End If
        f.stdType = rltStd.stdType
        f.stdName = rltStd.stdName
        f.stdFilter = rltStd.stdFilter
        f.stdFilterSpec = rltStd.stdFilterSpec
        f.StdMia = rltStd.StdMia
        f.ListGrpSpec = rltStd.ListGrpSpec
        f.treeSeparateFill = (rltStd.treeSeparateFill <> 0)
        f.multiSelList = (rltStd.multiSelList <> 0)
        f.ListFill = rltStd.ListFill
    End Sub

    ' 设置属性中基础标准有关信息（现有版本临时，可更改）
    ' stdNameOrId for stdType = CESEnum_StdType.ES_STD_NONE(means by stdId), eles means by stdName :: Trim
    Public Shared Sub SetFldStdInfoOnDynamic(ByVal f As xlField, ByVal stdNameOrId As String, ByVal stdType As CESEnum_StdType)
        ' Same lookup for an xlField. A result with stdId 0 leaves the field unchanged, and
        ' ListGrpSpec is not copied in this overload.
        Dim rltStd As CesFldStdList
        If stdType = CESEnum_StdType.ES_STD_NONE Then
            rltStd = f.m_oFldStdList.Item(stdNameOrId)
        Else
            rltStd = f.m_oFldStdList.FindByName(stdNameOrId, stdType)
        End If
        If rltStd.stdId = 0 Then Exit Sub
        f.StdType = rltStd.stdType
        f.stdName = rltStd.stdName
        f.StdFilter = rltStd.stdFilter
        f.StdFilterSpec = rltStd.stdFilterSpec
        f.StdMia = rltStd.StdMia

        f.TreeSeparateFill = (rltStd.treeSeparateFill <> 0)
        f.multiSelList = (rltStd.multiSelList <> 0)
        f.ListFill = rltStd.ListFill

    End Sub

    ''' <summary>
    ''' Page overload that forwards the page's session.
    ''' </summary>
    Public Shared Sub checkInAtLeave(ByVal page As System.Web.UI.Page, ByVal bookKey As String, Optional ByVal removeBookDataFromSession As Boolean = True, Optional ByVal isLastKK As Boolean = False)
        checkInAtLeave(page.Session, bookKey, removeBookDataFromSession, isLastKK)
    End Sub

    Public Shared Sub checkInAtLeave(ByVal session As System.Web.SessionState.HttpSessionState, ByVal bookKey As String, Optional ByVal removeBookDataFromSession As Boolean = True, Optional ByVal isLastKK As Boolean = False)
        ' Unless isLastKK is True, the session's "dowi" entry is dropped on every call, even when
        ' the guards below exit early.
        If Not isLastKK Then
            '当isLastKK为True时，有下面几种可能性(应该为保留dowi的情况): thisBook.isTemp/thisBook.docState=CEnum_docState.SELECTED_STATE_O)
            If session("dowi") IsNot Nothing Then
                session("dowi") = Nothing
            End If
        End If
        ' Nothing further happens without a connection, a book table, or an entry for bookKey.
        If session("conn") Is Nothing Then Exit Sub
        If session("bookDatas") Is Nothing Then Exit Sub
        Dim hBookDatas As Hashtable = session("bookDatas")
        If hBookDatas.Count = 0 Then Exit Sub
        If Not hBookDatas.ContainsKey(bookKey) Then Exit Sub

        Dim thisConn As connInfo = session("conn")
        Dim ep As BookData = hBookDatas.Item(bookKey)

        ' removeBookDataFromSession controls two things: whether checkInBook erases the book's
        ' local cache rows, and whether the entry leaves the session table.
        checkInBook(thisConn, ep.thisBook, removeBookDataFromSession)
        If removeBookDataFromSession Then
            DoRemoveBookDataFromSession(session, hBookDatas, bookKey)
        End If
    End Sub

    Public Shared Sub DoRemoveBookDataFromSession(ByVal page As System.Web.UI.Page, ByRef hBookDatas As Hashtable, ByVal bookKey As String)
        DoRemoveBookDataFromSession(page.Session, hBookDatas, bookKey)
    End Sub

    ''' <summary>
    ''' Removes the key. A table that still holds entries is written back to the session; a table
    ''' that is now empty is not written back.
    ''' </summary>
    Public Shared Sub DoRemoveBookDataFromSession(ByVal session As System.Web.SessionState.HttpSessionState, ByRef hBookDatas As Hashtable, ByVal bookKey As String)
        hBookDatas.Remove(bookKey)
        If hBookDatas.Count <> 0 Then
            session("bookDatas") = hBookDatas
        End If
    End Sub

    ''' <summary>
    ''' Deletes a case only after three checks, in this order: the state query must succeed, the
    ''' report must be writable (otherwise error 817), and the case must not be selected (otherwise
    ''' error 823, with sCur inserted into the message). sDesc is filled by the state query.
    ''' </summary>
    Public Shared Function DeleteCase(ByVal thisConn As connInfo, _
                                       ByVal rcId As String, _
                                       ByVal rtId As String, _
                                       ByVal mRm As System.Resources.ResourceManager, _
                                       ByRef sDesc As String, _
                                       ByRef errNum As Integer, _
                                       ByRef errDesc As String) As Boolean
        Dim esc As New ESCore.ESRepCase
        Dim bSelectedCase As Boolean
        esc.connect(thisConn.m_state)
        Dim bWritable As Boolean
        Dim sCur As String = ""
        If Not esc.checkState(rcId, Nothing, Nothing, Nothing, bSelectedCase, sCur, sDesc, thisConn.m_state.userId, bWritable) Then
            ' Subtracting vbObjectError turns the component's COM error code back into its own
            ' number, so vbObjectError + 5 gives 5.
            errNum = esc.errNumber - vbObjectError
            errDesc = esc.errDescription
            Return False
        End If
        If Not bWritable Then
            errNum = 817 '报表只读，用户不能改动报表，不能删除项目
            errDesc = mRm.GetString("S00309")
            Return False
        End If
        If bSelectedCase Then
            '不能删除 {0} 当前被处于选中状态，请先撤消。
            errNum = 823
            errDesc = PubWeb.rmFunc(mRm.GetString("S00233"), sCur)
            Return False
        End If
        Dim esmObj As New ESCore.ESMClass
        esmObj.connect(thisConn.m_state, "", 1)
        If Not esmObj.CaseDelete(rcId, rtId, Nothing) Then
            '删除项目失败。
            errNum = esmObj.errNumber - vbObjectError
            errDesc = esmObj.errDescription
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Undoes work item wiId through ESMClass. On failure it returns False and fills errNum and
    ''' errDesc from the component, the same way DeleteCase does.
    ''' </summary>
    Public Shared Function Undo(ByVal thisConn As connInfo, _
                                        ByVal wiId As String, _
                                        ByRef errNum As Integer, _
                                        ByRef errDesc As String) As Boolean


        Dim esmUndo As New ESCore.ESMClass
        esmUndo.connect(thisConn.m_state, "", 1)
        If Not esmUndo.Undo(wiId, Nothing, Nothing, True, "", False, Nothing) Then
            errNum = esmUndo.errNumber - vbObjectError
            errDesc = esmUndo.errDescription
            '取消失败。
            Return False
        Else
            Return True
        End If
    End Function

End Class
