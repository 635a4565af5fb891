''' <summary>Auto-fill plans: the list (frmAutoTasks), the editor (frmAutoFill, frmSchedule) and its back end (setESAFPlan).</summary>
<Collection("web")>
Public Class AutoFillTests
    ''' <summary>
    ''' The one app of the "web" collection, shared by every test here; plans, queues and templates
    ''' all live in its single store, so each test makes its own plan name.
    ''' </summary>
    Private ReadOnly m_app As WebApp

    Public Sub New(app As WebApp)
        m_app = app
        ' Puts two templates in place with known ids and names; INSERT OR REPLACE lets each
        ' construction run this again without a key clash, and the list and editor pages show
        ' these names joined by commas in rtIds order.
        m_app.Store("INSERT OR REPLACE INTO es_rt (id, name) VALUES ('rt901', 'Travel claim'), ('rt902', 'Purchase order')")
    End Sub

    ''' <summary>Posts to setESAFPlan.aspx as the editor's script does; returns its JSON.</summary>
    Private Shared Function Plan(b As Browser, op As String, fields As Dictionary(Of String, String)) As String
        ' The op goes both into the query string and into the request's xhId, as the other JSON
        ' calls in these tests send an id with each request.
        Return b.Post("Sa/setESAFPlan.aspx?op=" & op, fields, xhId:=op)
    End Function

    Private Shared Function SavePlan(b As Browser, name As String, rtIds As String, sch As String, Optional id As String = "") As String
        ' An empty id saves a new plan, while an existing plan's id changes that plan in place, as
        ' the edit test shows.
        Return Plan(b, "save", New Dictionary(Of String, String) From {{"id", id}, {"name", name}, {"rtIds", rtIds}, {"sch", sch}})
    End Function

    Private Function PlanId(name As String) As String
        ' A lookup by name is enough because a taken name is refused, so at most one plan carries
        ' it.
        Return CStr(m_app.Store("SELECT id FROM es_afplan WHERE name = @p0", name))
    End Function

    Private Shared Function NewName() As String
        ' Eight hex digits of a new GUID keep the names of plans made by different tests apart in
        ' the shared store.
        Return "Plan " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    <Fact>
    Public Sub AutoTasks_ListsThePlans_AndDeletesOne()
        Dim b = m_app.Admin()
        Dim a = NewName(), c = NewName()
        Assert.Contains("""isOk"":true", SavePlan(b, a, "rt901,rt902", "0|1||1|0|08:30|30|3"))
        Assert.Contains("""isOk"":true", SavePlan(b, c, "rt902", "2|1||32|1|08:00|2|4"))
        ' The esop = 1 queue count is taken before the delete, which must add exactly one such
        ' row.
        Dim queued = CLng(m_app.Store("SELECT count(*) FROM es_imq WHERE esop = 1"))

        Dim list = b.Get("Sa/frmAutoTasks.aspx")
        ' A row of the list holds the name, the schedule's text and the template names in the
        ' order of rtIds.
        Assert.Contains(a & "</td><td>每天 08:30</td><td>Travel claim,Purchase order</td>", list)
        Assert.Contains(c & "</td><td>每月最后一天 从08:00起每2小时</td><td>Purchase order</td>", list)
        Dim other As New Browser(m_app)
        other.SignIn(other.NewAccount(), "p1")
        ' A new account that is not the admin does not get the admin's plans on its list.
        Assert.DoesNotContain(c, other.Get("Sa/frmAutoTasks.aspx"))

        ' Delete is a postback that carries the chosen plan ids in hidSelIds together with the
        ' delete button's name and value.
        list = b.PostBack("Sa/frmAutoTasks.aspx", New Dictionary(Of String, String) From {{"hidSelIds", PlanId(a)}, {"btnDelete", "删除"}})
        Assert.DoesNotContain(a, list)
        Assert.Contains(c, list)
        Assert.Equal(queued + 1, CLng(m_app.Store("SELECT count(*) FROM es_imq WHERE esop = 1")))
    End Sub

    <Fact>
    Public Sub SetESAFPlan_MakesAndChangesAPlan_WithItsSchedule()
        Dim b = m_app.Admin()
        ' getDesc turns a schedule string into its text and saves nothing; frmSchedule puts the
        ' string it was handed back into its field.
        Assert.Contains("""desc"":""每2周的周一、周三 08:30""", Plan(b, "getDesc", New Dictionary(Of String, String) From {{"sch", "1|2|1,3|1|0|08:30|30|3"}}))
        Assert.Contains("value=""1|2|1,3|1|0|08:30|30|3""", b.Get("Sa/frmSchedule.aspx?v=" & Uri.EscapeDataString("1|2|1,3|1|0|08:30|30|3")))

        Dim name = NewName()
        SavePlan(b, name, "rt901", "1|2|1,3|1|0|08:30|30|3")
        Dim id = PlanId(name)
        ' Saving again under the plan's own id keeps its name without the taken-name error and
        ' replaces its templates and schedule.
        Assert.Contains("""isOk"":true", SavePlan(b, name, "rt902", "2|1||15|0|09:00|30|3", id))
        Assert.Contains(name & "</td><td>每月15日 09:00</td><td>Purchase order</td>", b.Get("Sa/frmAutoTasks.aspx"))
    End Sub

    <Fact>
    Public Sub SetESAFPlan_RefusesATakenName()
        Dim b = m_app.Admin()
        Dim name = NewName()
        SavePlan(b, name, "rt901", "0|1||1|0|08:30|30|3")
        Assert.Contains("""errNum"":54709", SavePlan(b, name, "rt902", "0|1||1|0|09:30|30|3"))
        Assert.Contains("""errNum"":54709", Plan(b, "checkUnique", New Dictionary(Of String, String) From {{"name", name}}))
        ' Both refusals left the store alone: only the first plan carries the name.
        Assert.Equal(1L, CLng(m_app.Store("SELECT count(*) FROM es_afplan WHERE name = @p0", name)))
    End Sub

    <Fact>
    Public Sub AutoFill_ShowsThePlan()
        Dim b = m_app.Admin()
        Dim name = NewName()
        SavePlan(b, name, "rt901,rt902", "1|1|5|1|1|07:15|45|3")
        Dim page = b.Get("Sa/frmAutoFill.aspx?id=" & PlanId(name))
        Assert.Contains("value=""" & name & """", page)
        Assert.Contains("value=""rt901,rt902""", page)
        Assert.Contains("value=""Travel claim,Purchase order""", page)
        ' The editor's schedule field holds the saved string with a '|' added at its end.
        Assert.Contains("value=""1|1|5|1|1|07:15|45|3|""", page)
        Assert.Contains("value=""每周的周五 从07:15起每45分钟""", page)
    End Sub
End Class
