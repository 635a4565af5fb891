' Stand-in for the engine's ESCore library: the parts that sign-in, sign-out and the menus use (ESM, ESMenu,
' ESAgentSet, ESNoticeList, ESTmp, ESTmpClass), working on the engine stand-in's SQLite store (see ESCommon.vb).
' Members that the stand-in does not hold yet (of ESRepCase, ESQry, ...) report so.
Imports ESCommon

Namespace ESCore

    Public Enum CESEnum_wiState
        wfall = 0
        CesWiBoth = 0
        wftodo = 1
        CesWiOnly = 1
        wiState_ALL = 0
        es_wiTodo = 1
        es_wiPrepare = 1
        wiState_done = 2
        wiWorking = 3
        WFISRUNNING = 1
        WFISSUPEND = 1
    End Enum

    Public Enum CESEnum_TabStyle
        ESTS_1 = 1
        ESTS_N = 2
        ESTS_X = 3
        ES_RANK_GSN = 3
        ' The same styles as the workbook model names them: fixed (one row), rows downward, cross, columns across.
        TABSTYLE_GD = 1
        TABSTYLE_CB = 2
        TABSTYLE_ZH = 3
        TABSTYLE_BC = 4
        ' And as the fingerprint check names them: a field's own cell, a row of its column, a column of its row.
        TabStyle_Horizon = 1
        TabStyle_Vertical = 2
        TabStyle_Simple = 4
        ' Columns across: each record is a column.
        TabStyle_Hor = 4
        ' As the list picker names them: a cross table, and one whose fields run along a row or a column (HeadMark).
        tsGrid = 3
        tsSImpRowCol = 4
        ' As the older tree picker (Scratch) names them: fixed, rows downward, cross, columns across.
        ESS_TAB_FIXED_TABLE_ = 1
        ESS_TAB_INCREASE_ROW_ = 2
        ESS_TAB_DECREASE_TABLE_ = 3
        ESS_TAB_INCREASE_COL_ = 4
    End Enum

    Public Enum CESEnum_StdType
        ES_STD_NONE = 0
        CES_List = 1
        CES_Tree = 2
        CES_Dynamic = 4
        ' A standard named by its id (as a dynamic field's rule gives it).
        StdType_Txt = 0
        ' As the list picker names them: a user's list, and a dynamic field whose standard a rule gives.
        stUserList = 1
        stUserDynamic = 4
        ' As the older tree picker (Scratch) names them: a dynamic field, and the tree that it takes.
        ESS_TREEWEB_CTRL_TREE_ = 4
        ESS_TREEWEB_CTRL_POPTREE_ = 2
    End Enum

    Public Enum CESEnum_GetRight
        CesRead = 1
    End Enum

    ''' <summary>Named by the web pages as a return type only; they fill it with their own editStyle's values.</summary>
    Public Enum editStyle
        textbox = 0
    End Enum

    Public Structure CESType_ESMenuItem
        Public Id As String
        Public Name As String
        Public path As String
        Public menu As String
        Public menuPath As String
        Public itmType As String
        Public hasGrp As Integer
    End Structure

    Public Structure CesFldStdList
        Public stdId As Integer
        Public stdType As CESEnum_StdType
        Public stdName As String
        Public stdFilter As String
        Public stdFilterSpec As String
        Public StdMia As Integer
        Public ListGrpSpec As String
        Public treeSeparateFill As Integer
        Public multiSelList As Integer
        Public ListFill As String
    End Structure

    ''' <summary>The session manager: connect, the log, the local tables and the end of a session.</summary>
    Partial Public Class ESM
        Inherits EngineObject

        Private m_localKey As String = ""

        Public Sub connect(ByVal state As CESType_ConnState, Optional ByVal localDBKey As String = "", Optional ByVal p3 As Integer = 0)
            conn(state)
            m_localKey = localDBKey
        End Sub

        Public Sub AddLog(ByVal funcName As String, ByVal desc As String, Optional ByVal appNo As CESEnum_AppNo = CESEnum_AppNo.ES_STD, Optional ByVal logType As CESEnum_LogType = CESEnum_LogType.ES_LOG_NORMAL)
            Store.Exec("insert into es_log (logTime, sesId, userId, appNo, logType, funcName, descr) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6)",
                       Store.Now(), If(m_state.sesId, ""), UserId, CInt(appNo), CInt(logType), If(funcName, ""), If(desc, ""))
        End Sub

        ''' <summary>Makes the tables of the local database that connect named (local.sql).</summary>
        Public Sub CreateLocalTabs()
            Store.CreateLocalTables(m_localKey)
        End Sub

        ''' <summary>Ends the server session: it no longer answers.</summary>
        Public Sub TerminateSession(ByVal sesId As String)
            Store.Exec("update es_session set endTime=@p0 where sesId=@p1 and endTime is null", Store.Now(), sesId)
        End Sub

        Public Function picToLocal(ByVal picNo As String, ByVal p2 As Integer) As String
            NotHeld()
            Return ""
        End Function

        Public Function CaseDelete(ByVal rcId As String, ByVal rtId As String, ByVal p3 As Object) As Boolean
            Return DeleteCase(rcId, rtId)
        End Function
    End Class

    Public Class ESMClass
        Inherits ESM
    End Class

    ''' <summary>The menus of the left frame: the templates a user may use, and the work items by task.</summary>
    Public Class ESMenu
        Inherits EngineList(Of CESType_ESMenuItem)

        ''' <summary>
        ''' The templates userId may use (es_rtacl, from the rights on them in es_tmpacl), then the views. When replacerId works for userId, only those the agency covers:
        ''' all of them when its sphere is "1", else the ids in its template list.
        ''' </summary>
        Public Function GetAll(ByVal userId As Object, ByVal replacerId As Object, ByVal p3 As Boolean, ByVal p4 As Object) As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            Dim only As String() = Nothing
            If Val(replacerId) <> 0 Then
                Dim a As DataRow = Store.Row("select sphere, tmpIds from es_agent where clientId=@p0 and agentUserId=@p1", Val(userId), Val(replacerId))
                If a Is Nothing Then Return Fail(24620, "This user has not made you the agent.")
                If a("sphere") <> "1" Then only = CStr(a("tmpIds")).Split(","c)
            End If
            ' With them the saved views that the user may see (es_view: userId 0 for everybody), "V", in their template's folder.
            For Each r As DataRow In Store.Query("select t.id, t.name, t.menuPath, t.hasGrp, a.itmType, t.id as rtId from es_rt t join es_rtacl a on a.rtId=t.id where a.userId=@p0" &
                    " union all select cast(v.id as text), v.name, t.menuPath, 0, 'V', v.rtId from es_view v join es_rt t on t.id=v.rtId where v.userId in (0, @p0) order by 3, 2", Val(userId)).Rows
                If only IsNot Nothing AndAlso Array.IndexOf(only, CStr(r("rtId"))) < 0 Then Continue For
                Dim m As New CESType_ESMenuItem
                m.Id = r("id")
                m.Name = r("name")
                m.menuPath = r("menuPath")
                m.path = r("menuPath")
                m.hasGrp = r("hasGrp")
                m.itmType = r("itmType")
                m_items.Add(m)
            Next
            Return True
        End Function

        ''' <summary>
        ''' The user's work items by template and task: Id "rtId/taskId-state", Name the task, path the template,
        ''' menu the state (1 to do, 2 done), menuPath the template's folder. wiState wftodo gives the to-do ones only,
        ''' a task id p5 (not 0) that task's only.
        ''' </summary>
        Public Function GetWiTree(ByVal userId As Object, ByVal wiState As CESEnum_wiState, ByVal p3 As Object, ByVal agentId As Object, ByVal p5 As Integer, ByVal filter As String, ByVal p7 As String) As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            For Each r As DataRow In Store.Query("select w.rtId, w.wftId, w.wftName, w.state, t.name, t.menuPath, t.hasGrp from es_wi w join es_rt t on t.id=w.rtId where w.userId=@p0 and (@p1=0 or w.state=@p1) and (@p2=0 or w.wftId=@p2) group by w.rtId, w.wftId, w.state order by w.state, t.name, w.wftId", Val(userId), CInt(wiState), p5).Rows
                Dim m As New CESType_ESMenuItem
                m.Id = r("rtId") & "/" & r("wftId") & "-" & r("state")
                m.Name = r("wftName")
                m.path = r("name")
                m.menu = CStr(r("state"))
                m.menuPath = r("menuPath")
                m.hasGrp = r("hasGrp")
                m_items.Add(m)
            Next
            Return True
        End Function
    End Class

    Public Class ESMenuClass
        Inherits ESMenu
    End Class

    ''' <summary>
    ''' Who works for whom. A client (ClientID) names its agents in AgentUsers:
    ''' &lt;AgentUsers&gt;&lt;AgentUser AgentUserID="" AgentSphere="" TmpIDs=""/&gt;...&lt;/AgentUsers&gt;, from BeginTime on,
    ''' until DueTime when style is 1.
    ''' </summary>
    Public Class ESAgentSet
        Inherits EngineObject

        Public ClientID As Object
        Public AgentUsers As String = ""
        Public BeginTime As Date
        Public DueTime As Date = #1/1/1900#
        Public CreateTime As Date
        Public style As Short
        Public State As Integer

        ''' <summary>The condition that an agency is in force on the day (yyyy-MM-dd) given in parameter @p{n}.</summary>
        Private Shared Function InForceSql(ByVal n As Integer) As String
            Return "state=0 and beginTime<=@p" & n & " and (style=0 or dueTime>=@p" & n & ")"
        End Function

        Private Shared Function Today() As String
            Return DateTime.Today.ToString("yyyy-MM-dd")
        End Function

        Friend Shared Function InForce(ByVal clientId As Long, ByVal agentUserId As Long) As Boolean
            Return Store.Scalar("select count(*) from es_agent where clientId=@p0 and agentUserId=@p1 and " & InForceSql(2), clientId, agentUserId, Today()) > 0
        End Function

        ''' <summary>The users that userId works for, as "id|name|flag,...": flag 1 when the agency is not in force now.</summary>
        Public Function GetClients(ByVal userId As Object, ByRef clients As String) As Boolean
            clients = ""
            If Not InSession() Then Return False
            Dim l As New List(Of String)
            For Each r As DataRow In Store.Query("select a.clientId, u.name, (" & InForceSql(1) & ") as ok from es_agent a join es_user u on u.id=a.clientId where a.agentUserId=@p0 order by a.clientId", Val(userId), Today()).Rows
                l.Add(r("clientId") & "|" & r("name") & "|" & If(r("ok") <> 0, "0", "1"))
            Next
            clients = String.Join(",", l)
            Return True
        End Function

        ''' <summary>Loads the agency that userId has set (AgentUsers stays "" when there is none).</summary>
        Public Function GetCurrent(ByVal userId As Object, ByVal p2 As Boolean) As Boolean
            If Not InSession() Then Return False
            AgentUsers = ""
            Dim t As DataTable = Store.Query("select * from es_agent where clientId=@p0 order by agentUserId", Val(userId))
            If t.Rows.Count = 0 Then Return True
            Dim doc As New XmlDocument, root As XmlElement = doc.CreateElement("AgentUsers")
            For Each r As DataRow In t.Rows
                Dim e As XmlElement = doc.CreateElement("AgentUser")
                e.SetAttribute("AgentUserID", r("agentUserId"))
                e.SetAttribute("AgentSphere", r("sphere"))
                e.SetAttribute("TmpIDs", r("tmpIds"))
                root.AppendChild(e)
            Next
            AgentUsers = root.OuterXml
            Dim f As DataRow = t.Rows(0)
            ClientID = f("clientId")
            BeginTime = CDate(f("beginTime"))
            DueTime = If(IsDBNull(f("dueTime")), #1/1/1900#, CDate(f("dueTime")))
            CreateTime = CDate(f("createTime"))
            style = f("style")
            State = f("state")
            Return True
        End Function

        ''' <summary>Replaces ClientID's agents with those in AgentUsers.</summary>
        Public Function Save() As Boolean
            If Not InSession() Then Return False
            Dim doc As New XmlDocument
            doc.LoadXml(AgentUsers)
            Dim due As Object = If(style = 1, CObj(DueTime.ToString("yyyy-MM-dd")), Nothing)
            Store.Exec("delete from es_agent where clientId=@p0", Val(ClientID))
            For Each e As XmlElement In doc.DocumentElement.ChildNodes
                Store.Exec("insert into es_agent (clientId, agentUserId, sphere, tmpIds, style, beginTime, dueTime, createTime, state) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8)",
                           Val(ClientID), Val(e.GetAttribute("AgentUserID")), e.GetAttribute("AgentSphere"), e.GetAttribute("TmpIDs"), CInt(style),
                           BeginTime.ToString("yyyy-MM-dd"), due, CreateTime.ToString("yyyy-MM-dd HH:mm:ss"), State)
            Next
            Return True
        End Function

        ''' <summary>Ends ClientID's agency: its agents no longer work for it.</summary>
        Public Function Revoke() As Boolean
            If Not InSession() Then Return False
            Store.Exec("delete from es_agent where clientId=@p0", Val(ClientID))
            Return True
        End Function
    End Class

    Public Class ESNotice
        Public Id As Integer
        Public RcId As String
        Public DB As String
        Public Title As String
        Public CreTime As Date
    End Class

    ''' <summary>The notices shown on the sign-in page, newest first.</summary>
    Public Class ESNoticeList
        Inherits EngineList(Of ESNotice)

        ''' <summary>The notices in state (1: published), at most top of them (-1: all); p3 is not used.</summary>
        Public Function GetAll(ByVal state As Integer, ByVal top As Integer, ByVal p3 As String) As Boolean
            ClearErr()
            m_items.Clear()
            For Each r As DataRow In Store.Query("select * from es_notice where state=@p0 order by creTime desc, id desc limit @p1", state, top).Rows
                Dim n As New ESNotice
                n.Id = r("id")
                n.RcId = r("rcId")
                n.DB = m_state.db
                n.Title = r("title")
                n.CreTime = CDate(r("creTime"))
                m_items.Add(n)
            Next
            Return True
        End Function
    End Class

    ''' <summary>One template, by id.</summary>
    Partial Public Class ESTmp
        Inherits EngineObject

        Public rtName As String = ""

        Public Shadows Sub conn(ByVal state As CESType_ConnState, Optional ByVal p2 As String = "")
            MyBase.conn(state)
        End Sub

        Public Function GetOne(ByVal rtId As String, Optional ByVal p2 As Integer = 1) As Boolean
            ClearErr()
            Dim v As Object = Store.Scalar("select name from es_rt where id=@p0", rtId)
            If v Is Nothing Then Return Fail(24630, "No such template: " & rtId)
            rtName = v
            LoadProp(rtId)
            Return True
        End Function
    End Class

    Public Class CESType_TmpClass
        Public Id As Integer
        Public Name As String
        Public FullName As String
    End Class

    ''' <summary>The template folders.</summary>
    Public Class ESTmpClass
        Inherits EngineList(Of CESType_TmpClass)

        Public Function GetAll(ByVal p1 As Integer, ByVal p2 As Boolean) As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            For Each r As DataRow In Store.Query("select * from es_rtclass order by fullName").Rows
                Dim c As New CESType_TmpClass
                c.Id = r("id")
                c.Name = r("name")
                c.FullName = r("fullName")
                c.superId = r("superId")
                m_items.Add(c)
            Next
            Return True
        End Function
    End Class

    ' What follows is named by the web pages of this step but not held by the stand-in yet.

    Public Class ESStdAutoId
        Inherits EngineObject

        Public Sub FreeOrdered(ByVal rcId As String, ByVal wiId As String, ByVal sesId As String, ByVal p4 As Object)
            NotHeld()
        End Sub
    End Class

    Partial Public Class ESRepCase
        Inherits EngineObject

        Public Sub connect(ByVal state As CESType_ConnState)
            conn(state)
        End Sub

        Public Function checkState(ByVal rcId As String, ByVal p2 As Object, ByVal p3 As Object, ByVal p4 As Object, ByRef checkedOut As Boolean, ByRef cur As String, ByRef desc As String, ByVal userId As String, ByRef writable As Boolean) As Boolean
            Return CaseState(rcId, checkedOut, cur, desc, userId, writable)
        End Function
    End Class

    Partial Public Class ESQry
        Inherits EngineObject

        ''' <summary>A field of the view by its column name.</summary>
        Public Function Fld(ByVal name As String) As CESType_ListFld
            NotHeld()
            Return New CESType_ListFld
        End Function
    End Class

    Partial Public Structure CESType_ListFld
        Public FldId As Integer
    End Structure

    Public Class ESFldStdList
        ''' <summary>The standard whose id is key (stdId 0 when there is none).</summary>
        Default Public ReadOnly Property Item(ByVal key As Object) As CesFldStdList
            Get
                Dim r As DataRow = Store.Row("select * from es_std where id=@p0", Val(key))
                If r Is Nothing Then Return New CesFldStdList
                Return New CesFldStdList With {.stdId = r("id"), .stdType = CInt(r("stdType")), .stdName = r("name"), .StdMia = r("mia"), .multiSelList = r("multiSelect")}
            End Get
        End Property

        Public Function FindByName(ByVal name As String, ByVal stdType As CESEnum_StdType) As CesFldStdList
            Return New CesFldStdList
        End Function
    End Class

    Partial Public Class ESxlField
        Public Id As Long
        Public HeadMark As Integer
        Public BaseType As CESEnum_BaseType
        Public FldStdList As New ESFldStdList
        Public stdType As CESEnum_StdType
        Public stdName As String
        Public stdFilter As String
        Public stdFilterSpec As String
        Public StdMia As Integer
        Public ListGrpSpec As String
        Public treeSeparateFill As Boolean
        Public multiSelList As Boolean
        Public ListFill As String
    End Class

    Partial Public Class ESxlTable
        Inherits EngineObject

        Public Id As Integer
        Public style As CESEnum_TabStyle
        Public ReadOnly Fields As New ESxlFields
    End Class

    ''' <summary>The tables of a template; Item takes a 1-based index or "T" and the table id.</summary>
    Partial Public Class ESxlTables
        Inherits EngineList(Of ESxlTable)

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As ESxlTable Implements _ESxlTables.Item
            Get
                Return m_items.Find(Function(t) "T" & t.Id = key)
            End Get
        End Property
    End Class

End Namespace
