Imports System.Xml

' A dynamic field's rule on an open workbook (RequestUrl/ESTable_getStd_forDynamicV1.aspx): the workbook's tables and
' fields from its template (BaseBook.Tables), the cell that the rule is applied to (xlRng), and the values of the rule's
' variables at that cell, which Rules.Rule_GetRepVar puts where the engine's rule agent reads them (local rule_var).

Partial Public Class xlField
    ''' <summary>The cell of the field's heading row (a repeating table's first row).</summary>
    Public r, c As Integer
    ''' <summary>The field's dynamic rule, "" when it has none.</summary>
    Public opCondSpec As String = ""
End Class

Partial Public Class xlRng
    ''' <summary>The sheet's 0-based place in the workbook.</summary>
    Public sheet As Integer

    Public Sub setRng(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer, ByVal sheet As Integer)
        Me.r1 = r1 : Me.c1 = c1 : Me.r2 = r2 : Me.c2 = c2 : Me.sheet = sheet
    End Sub
End Class

Partial Public Class xlTable
    Public tabId As Long
End Class

Partial Public Class xlTables
    ''' <summary>Field fid of any table, or Nothing.</summary>
    Public Function GetFld(ByVal fid As String) As xlField
        For Each t As xlTable In Tables.Values
            Dim f As xlField = t.item(xlField.MakeLocalName(Val(fid)))
            If f IsNot Nothing Then Return f
        Next
        Return Nothing
    End Function
End Class

Namespace inc
    Partial Public Class BaseBook
        Friend ReadOnly Property Conn As connInfo
            Get
                Return m_thisConn
            End Get
        End Property
    End Class
End Namespace

Partial Public Class Rules
    Private m_book As BaseBook

    Public Sub New()
    End Sub

    Public Sub New(ByVal book As BaseBook)
        m_book = book
    End Sub

    ''' <summary>
    ''' Puts the values of the rule's variables (repVar: fields F&lt;id&gt; of table tabId, comma-separated) at cell rng into
    ''' the local rule_var rows of the book: a repeating table's field in rng's row (bIsVert) or column, a one-row
    ''' table's field in its own cell.
    ''' </summary>
    Public Sub Rule_GetRepVar(ByRef repVar As String, ByVal tabId As Long, ByVal bIsVert As Boolean, ByVal rng As xlRng, ByVal p5 As Boolean)
        Dim db As ESCommon.IDBAccessor = m_book.Conn.localDba, kk As String = m_book.BookProp.kk
        Dim rows As ArrayList = m_book.moArrV(rng.sheet)
        For Each v As String In repVar.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim f As xlField = m_book.Tables.GetFld(v.Substring(1))
            If f Is Nothing Then Continue For
            Dim r As Integer = f.r, c As Integer = f.c
            If f.Parent.tabId = tabId AndAlso f.Parent.Style <> ESCore.CESEnum_TabStyle.TABSTYLE_GD Then
                If bIsVert Then r = rng.r1 Else c = rng.c1
            End If
            Dim value As Object = Nothing
            If r < rows.Count AndAlso c < CType(rows(r), ArrayList).Count Then value = PubWeb.getProp(CType(rows(r), ArrayList)(c), "v", Nothing)
            Dim cols(2) As ESCommon.CESType_dbCol
            Dim p As New ESCommon.DBPubClass()
            p.SetDbCol(cols(0), kk, "kk", ESCommon.CESEnum_DataType.ESDT_String, False, "=", False, False)
            p.SetDbCol(cols(1), v, "name", ESCommon.CESEnum_DataType.ESDT_String, False, "=", False, False)
            p.SetDbCol(cols(2), value, "v", ESCommon.CESEnum_DataType.ESDT_String, False, "=", False, False)
            db.ExecSql("insert or replace into rule_var (kk, name, v) values (@kk, @name, @v)", cols)
        Next
    End Sub
End Class
