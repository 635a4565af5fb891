' Edits the filter conditions for the table named in the query string, kept as XML in Session
' "filter". Each request rebuilds tabCond in the same order: a header row, then one row per
' condition saved in that XML, then a blank row for every list field that has no saved condition.
' The OK button runs MarkFilter, which turns the rows back into XML in the format InitApp reads.
' It stores that XML in the session and closes the window.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Public Class Appfunc_dataFilter
    Inherits ESBasePage

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents btnOk As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents tabCond As Global.System.Web.UI.WebControls.Table

    ''' <summary>
    ''' Cell positions of every tabCond row. The header and the content rows both add cells in this
    ''' order, and initTabCond and MarkFilter read cells by these indexes, so any change to the cell
    ''' order must also change this enum.
    ''' </summary>
    Private Enum colHeader
        rtTName = 0
        rtfName = 1
        Op = 2
        Value1 = 3
        Value2 = 4
        rttId = 5
        rtfId = 6
        type = 7
        dataType = 8
        itemData = 9
    End Enum


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.DataBind()
        ' Kept in ViewState for initTabCond, which looks up the list definition by this name.
        Me.ViewState.Item("tbName") = Request.QueryString.Item("tbName")
        ' This runs on postbacks too, so the table is rebuilt from the session filter before
        ' btnOk_ServerClick reads it.
        Call InitApp(CStr(Session.Item("filter")))
    End Sub

    Private Sub InitApp(ByVal DataFilter As String)
        Dim elem As XmlElement
        Dim subelem As XmlElement
        Dim doc As XmlDocument
        doc = New XmlDocument
        Call setTabCondHead()
        Select Case DataFilter
            ' An empty filter adds no saved rows, so only the header and the blank field rows
            ' appear.
            Case ""
            Case Else
                Call doc.LoadXml(DataFilter)
                subelem = doc.DocumentElement
                ' Each child of the root becomes one row. The attribute names match the ones
                ' MarkFilter writes, so a saved filter reloads exactly.
                For Each elem In subelem.ChildNodes
                    Call setTabCondContent(elem.GetAttribute("rtTName"), elem.GetAttribute("rtfName"),
                                           elem.GetAttribute("op"), elem.GetAttribute("v1"),
                                           elem.GetAttribute("v2"), elem.GetAttribute("rttId"),
                                           elem.GetAttribute("rtfId"), elem.GetAttribute("type"),
                                           elem.GetAttribute("dataType"), elem.GetAttribute("itemData"))
                Next
        End Select

        ' This runs after the saved rows are added, so fields that already have a saved condition
        ' are skipped rather than shown twice.
        Call initTabCond()
        tabCond.Attributes.Add("style",
                               "margin-top: 20px;border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
    End Sub

    '过滤掉table中已经存在的列，没有存起来的列才显示到坐标列表中
    Private Sub initTabCond()
        Dim j As Integer
        Dim Exist As Boolean
        Dim i As Integer
        Dim Itemdata As String
        Dim DispName As String
        Dim liststd As ESCore.ESStdList
        Dim dtName As String
        liststd = New ESCore.ESStdList
        Call liststd.conn(thisConn.m_state)
        ' On failure the error is shown and the sub exits, leaving only the header and any saved
        ' rows.
        If liststd.GetOne(2, Me.ViewState.Item("tbName")) = False Then
            Call errWindow.errDebug(Me, CStr(liststd.errNumber - vbObjectError),
                                    liststd.errDescription, True)
            Exit Sub
        End If
        dtName = liststd.ds.dtName
        For i = 1 To liststd.CountListFld
            With liststd.ListFld(i)
                Exist = False
                ' The header row is scanned as well, but its hidden rtfId cell is empty.
                For j = 0 To tabCond.Rows.Count - 1
                    If CStr(tabCond.Rows(j).Cells(colHeader.rtfId).Text) = .FldId.ToString Then
                        Exist = True
                        Exit For
                    End If
                Next j
                If Exist = True Then Continue For
                DispName = .dispName
                ' Itemdata becomes "8" for base types 2 and 8 and "1" otherwise. It is held in a
                ' hidden cell and written unchanged into the filter XML.
                If .BaseType = 2 Or .BaseType = 8 Then
                    Itemdata = CStr(8)
                Else
                    Itemdata = CStr(1)
                End If
                ' An empty op leaves the dropdown on its default operator, and the type is 0 for
                ' these new rows.
                Call setTabCondContent(dtName, DispName, "", "", "", liststd.ds.dtId, .FldId, 0, .BaseType, Itemdata)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Builds row 0, which MarkFilter skips by starting at index 1.
    ''' </summary>
    Private Sub setTabCondHead()
        Dim row As TableRow
        Dim cell As TableCell
        row = New TableRow
        cell = New TableCell
        cell.Text = mRm.GetString("S01048")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = mRm.GetString("S01044")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = mRm.GetString("S01045")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = mRm.GetString("S01049")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = mRm.GetString("S01050")
        row.Cells.Add(cell)

        ' Five hidden empty cells keep the header's cell count equal to that of the content rows.
        cell = New TableCell
        cell.Text = ""
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = ""
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = ""
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = ""
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = ""
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        row.BackColor = Drawing.Color.FromName(CStr(Me.Application.Item("thBgColor")))
        tabCond.Rows.Add(row)
    End Sub

    Private Sub setTabCondContent(ByVal rtTName As Object, ByVal rtfName As Object, ByVal op As Object,
                                  ByVal v1 As Object, ByVal v2 As Object, ByVal rttId As Object,
                                  ByVal rtfId As Object, ByVal type As Object, ByVal datatype As Object,
                                  ByVal itemdata As Object)
        Dim row As TableRow
        Dim cell As TableCell
        Dim box As DropDownList
        Dim difItems, defOp As String
        row = New TableRow
        cell = New TableCell
        box = New DropDownList
        Dim textbox1 As TextBox
        textbox1 = New TextBox

        cell.Text = rtTName
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = rtfName
        row.Cells.Add(cell)

        cell = New TableCell
        box = New DropDownList
        ' The ID is built from the field id, so each row's dropdown is distinct as long as field
        ' ids don't repeat.
        box.ID = "opDll" & rtfId.ToString
        box.Page = Me
        ' Ten entries in the order that MarkFilter's codes 1 to 10 assume: 1 to 6 are the
        ' comparisons, 7 is between, 8 like, 9 is not null and 10 is null.
        difItems = "=,<>,>,>=,<,<=,between:" & mRm.GetString("S00287") & ",like:" & mRm.GetString("S00073") & ",is not null:" & mRm.GetString("S00285") & ",is null:" & mRm.GetString("S00286")
        ' The default operator is like when datatype is 2 and = otherwise; a saved op below
        ' overrides it.
        defOp = IIf(datatype = 2, "like", "=")
        Call publicCls.CreateDropListBydef(box, difItems, defOp)
        ' Saved op codes are 1-based. For example, op "7" sets index 6, the between entry.
        If op <> "" Then
            box.SelectedIndex = op - 1
        End If
        cell.Controls.Add(box)
        row.Cells.Add(cell)

        cell = New TableCell
        textbox1 = New TextBox
        textbox1.Text = v1
        textbox1.Style.Add("width", "110px")
        cell.Style.Add("width", "110px")
        cell.Controls.Add(textbox1)
        row.Cells.Add(cell)

        cell = New TableCell
        textbox1 = New TextBox
        textbox1.Text = v2
        textbox1.Style.Add("width", "110px")
        cell.Style.Add("width", "110px")
        cell.Controls.Add(textbox1)
        row.Cells.Add(cell)

        ' These hidden cells carry the ids and types through each rebuild so that MarkFilter can
        ' copy them into the XML.
        cell = New TableCell
        cell.Text = rttId
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = rtfId
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = type
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = datatype
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        cell = New TableCell
        cell.Text = itemdata
        cell.Style.Add("display", "none")
        row.Cells.Add(cell)

        tabCond.Rows.Add(row)
    End Sub

    Protected Sub btnOk_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.ServerClick
        Dim filter As String
        filter = MarkFilter()
        ' InitApp reads this on the next load. An empty string clears the filter.
        Session.Item("filter") = filter
        ' Closes the popup on the client after the filter is stored.
        Call errWindow.innerScript(Me, "window.close();", "JavaScript", "showMsgClientScript", True, 1)
    End Sub

    Private Function MarkFilter() As String
        Dim itemdata As String
        Dim dll As WebControls.DropDownList
        Dim row As Long
        Dim i As Integer
        Dim DataType As String
        Dim v1, v2 As String
        Dim Key As Long
        Dim condition As XmlElement
        Dim ParentElement As XmlElement
        Dim doc As XmlDocument
        Dim filter As String
        Dim op As String
        Dim op1 As String
        Dim type As String
        doc = New XmlDocument
        dll = New WebControls.DropDownList
        Dim rtTName As String, rtfName As String, rttId As String,
            rtfId As String
        Dim text1, text2 As New WebControls.TextBox
        ParentElement = doc.CreateElement("filter")
        ParentElement.SetAttribute("op", "and")
        ' The count includes the header row, so the loop starts at 1.
        row = tabCond.Rows.Count
        For Key = 1 To row - 1
            rtTName = tabCond.Rows(Key).Cells(colHeader.rtTName).Text
            rtfName = tabCond.Rows(Key).Cells(colHeader.rtfName).Text
            rttId = tabCond.Rows(Key).Cells(colHeader.rttId).Text
            rtfId = tabCond.Rows(Key).Cells(colHeader.rtfId).Text
            type = tabCond.Rows(Key).Cells(colHeader.type).Text
            DataType = tabCond.Rows(Key).Cells(colHeader.dataType).Text
            itemdata = tabCond.Rows(Key).Cells(colHeader.itemData).Text
            dll = tabCond.Rows(Key).Cells(colHeader.Op).Controls(0)
            ' A dropdown with nothing selected gives index -1, so i becomes 0, which the test
            ' below rejects.
            i = dll.SelectedIndex + 1
            text1 = tabCond.Rows(Key).Cells(colHeader.Value1).Controls(0)
            v1 = Trim(text1.Text)
            text2 = tabCond.Rows(Key).Cells(colHeader.Value2).Controls(0)
            v2 = Trim(text2.Text)
            ' A row is kept only if an operator is chosen. Codes 9 and 10 need no values, every
            ' other code needs v1, and between also needs v2. For example, between with v1 "1" and
            ' an empty v2 is dropped, while is null with both values empty is kept.
            If i <> 0 And (i = 10 Or i = 9 Or (i <> 10 And i <> 9 And v1 <> "")) _
                And ((i <> 7) Or (i = 7 And v2 <> "")) Then
                op = dll.Text
                condition = doc.CreateElement("cond")
                Call ParentElement.AppendChild(condition)
                Call condition.SetAttribute("rtTName", rtTName)
                Call condition.SetAttribute("rtfName", rtfName)
                Call condition.SetAttribute("rttId", rttId)
                Call condition.SetAttribute("rtfId", rtfId)
                Call condition.SetAttribute("type", type)
                ' For codes 1 to 6, op1 is the shown text of the selected item; the other codes
                ' use fixed keywords.
                If i <= 6 Then
                    op1 = dll.SelectedItem.Text
                ElseIf i = 7 Then
                    op1 = "between"
                ElseIf i = 8 Then
                    op1 = "like"
                ElseIf i = 9 Then
                    op1 = "is not null"
                ElseIf i = 10 Then
                    op1 = "is null"
                End If
                ' Stored 1-based, which is the form setTabCondContent converts back into a
                ' SelectedIndex.
                Call condition.SetAttribute("op", i)
                Call condition.SetAttribute("op1", op1)
                Call condition.SetAttribute("v1", v1)
                Call condition.SetAttribute("v2", v2)
                Call condition.SetAttribute("dataType", DataType)
                Call condition.SetAttribute("itemData", itemdata)
            End If
        Next
        ' With no kept conditions the result is "", which InitApp treats as no filter, rather than
        ' an empty filter element.
        If ParentElement.HasChildNodes = True Then
            filter = ParentElement.OuterXml
        Else
            filter = ""
        End If
        MarkFilter = filter
    End Function
End Class
