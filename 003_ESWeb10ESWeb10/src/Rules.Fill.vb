Imports System.Xml

''' <summary>The fill rules of an open workbook: a rule fills a field's cells with the value of its spec (ESCore.ESRules).</summary>
Partial Public Class Rules
    Public errNumber As Integer
    Public errDesc As String = ""

    ''' <summary>The fill rules (comma-separated) that the fields cellFields (ids, comma-separated) carry in the regions tsNode (ts/t/f @rules).</summary>
    Public Shared Sub GetRules(ByRef sRules As String, ByVal cellFields As String, ByVal tsNode As XmlElement)
        For Each id As String In If(cellFields, "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim f As XmlElement = tsNode.SelectSingleNode("t/f[@i='" & id.Trim() & "' and @rules]")
            If f Is Nothing Then Continue For
            For Each r As String In f.GetAttribute("rules").Split(","c)
                PubWeb.f_appItemToList(r, sRules, ",", True)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Applies the fill rules sRules (ids, comma-separated) to book: each fills its field's cells (a repeating table's
    ''' filled rows) with its spec's value at that cell (the values of its variables through Rule_GetRepVar and the rule
    ''' agent); with a sheet sh (1-based) and rows r1..r2 (r2 &lt; r1: r1 alone), a repeating field of that sheet only in
    ''' those rows. Each changed cell goes into book.ArrVResult. False with errNumber and errDesc when a rule fails. The
    ''' template model holds no input variables, external functions or growing regions: inputs, need1 and needExpand stay.
    ''' </summary>
    Public Function Rule_Apply(ByVal useBy As String, ByVal sRules As String, ByVal inputs As XmlElement, ByVal conn As connInfo, ByVal rm As Object,
                               ByVal book As BaseBook, ByRef need1 As Boolean, ByRef needExpand As Boolean, ByVal first As Boolean,
                               ByVal sh As Integer, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As Boolean
        m_book = book
        Dim all As New ESCore.ESRulesClass
        all.conn(conn.m_state)
        all.setFilter(New ESCore.CESType_FilterRule With {.rtIds = book.BookProp.RtId})
        Dim agent As New ESCore.ESRuleAgent
        agent.connect(conn.m_state, conn.localDBKey)
        agent.initForApply(book.BookProp.RtId, conn.m_state.userId, book.BookProp.RcId, book.BookProp.kk, book.BookProp.wftName, Nothing)
        If Not all.GetAll(False) Then Return Failed(all.errNumber, all.errDescription)
        For Each id As String In If(sRules, "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim rule As ESCore.ESRule = Nothing
            For i As Integer = 1 To all.Count
                If CStr(all.Item(i).RuleId) = id.Trim() Then rule = all.Item(i)
            Next
            If rule Is Nothing Then Return Failed(239, "No such fill rule: " & id)
            Dim f As xlField = book.Tables.GetFld(rule.FldId)
            Dim fe As XmlElement = book.moTpRoot.SelectSingleNode("t/f[@i='" & rule.FldId & "']")
            Dim sheet As Integer = f.Parent.SheetId - 1
            Dim repeating As Boolean = CType(fe.ParentNode, XmlElement).GetAttribute("style") <> "1"
            Dim rows As List(Of List(Of Hashtable)) = book.TableRows(fe.ParentNode)
            Dim vars As String = agent.getRepVar(rule.Spec)
            For n As Integer = 0 To rows.Count - 1
                Dim r As Integer = f.r + n
                If rows(n) Is Nothing Then Continue For
                If repeating AndAlso sh = sheet + 1 AndAlso r1 >= 0 AndAlso (r < r1 OrElse r > Math.Max(r1, r2)) Then Continue For
                Dim rng As New xlRng
                rng.setRng(r, f.c, r, f.c, sheet)
                Rule_GetRepVar(vars, f.Parent.tabId, True, rng, True)
                Dim rs As ESCommon.IRecordset = agent.ApplySimple(rule.Spec)
                If agent.errNumber <> 0 Then Return Failed(agent.errNumber, agent.errDescription)
                Dim v As String = If(rs.RowCount = 0 OrElse IsDBNull(rs.Fields(0, 0)), "", Convert.ToString(rs.Fields(0, 0), Globalization.CultureInfo.InvariantCulture))
                Dim cell As Hashtable = CType(CType(book.moArrV(sheet), ArrayList)(r), ArrayList)(f.c)
                cell("v") = v : cell("txt") = v
                book.ArrVResult.Add(New Hashtable From {{"t", sheet}, {"r", r}, {"c", f.c}, {"v", v}})
            Next
        Next
        Return True
    End Function

    Private Function Failed(ByVal number As Integer, ByVal desc As String) As Boolean
        errNumber = If(number < 0, number - vbObjectError, number)
        errDesc = desc
        Return False
    End Function
End Class
