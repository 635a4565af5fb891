Imports System.Xml
Imports ESCore

Namespace inc
    ''' <summary>The open workbook's tables and fields, and its cells by place.</summary>
    Partial Public Class BaseBook
        Private m_esTables As ESxlTables
        Private m_tables As xlTables

        ''' <summary>As New(thisConn, data), with moFormat the formatter of cell values; the two flags are not used here.</summary>
        Public Sub New(ByVal thisConn As connInfo, ByVal data As BookData, ByVal p3 As Boolean, ByVal format As Object, ByVal p5 As Boolean)
            Me.New(thisConn, data)
            moFormat = format
        End Sub

        ''' <summary>The 0-based place in moArrV of sheet number no.</summary>
        Private Function SheetIndex(ByVal no As Integer) As Integer
            Return CInt(CType(moTpRoot.SelectSingleNode("WebContent/bk/sh[@no='" & no & "']"), XmlElement).GetAttribute("i")) - 1
        End Function

        ''' <summary>The template's tables and fields as the engine holds them.</summary>
        Public ReadOnly Property EsTables As ESxlTables
            Get
                If m_esTables Is Nothing Then
                    Dim ts As New ESxlTables
                    If Not ts.GetAll(BookProp.RtId) Then Throw New Exception(ts.errDescription)
                    m_esTables = ts
                End If
                Return m_esTables
            End Get
        End Property

        ''' <summary>The workbook model of EsTables: each table on its sheet, each field at its cell (rng).</summary>
        Public ReadOnly Property Tables As xlTables
            Get
                If m_tables Is Nothing Then
                    m_tables = New xlTables
                    For Each et As ESxlTable In EsTables
                        Dim t As New xlTable With {.tabId = et.Id, .Style = et.style, .SheetId = SheetIndex(et.Sheet) + 1}
                        For Each ef As ESxlField In et.Fields
                            Dim f As New xlField With {.Parent = t, .Id = ef.Id, .FldName = ef.Name, .stdName = ef.stdName, .r = ef.r, .c = ef.c,
                                                       .opCondSpec = ef.opCondSpec, .m_oFldStdList = New ESFldStdList,
                                                       .ScopeOfFpMatch = ef.ScopeOfFpMatch, .RtfIdForFpMatch = ef.RtfIdForFpMatch}
                            f.rng.r1 = ef.r : f.rng.r2 = ef.r : f.rng.c1 = ef.c : f.rng.c2 = ef.c
                            t.Fields(f.LocalName) = f
                        Next
                        m_tables.Tables(t.LocalName) = t
                    Next
                End If
                Return m_tables
            End Get
        End Property

        ''' <summary>The field whose cell is row r, column c of sheet sheetId (from 1), or Nothing.</summary>
        Public Function GetFldWithPosition(ByVal sheetId As Integer, ByVal r As Integer, ByVal c As Integer) As xlField
            Return Tables.GetFld(CLng(Val(PubWeb.getProp(Cell(sheetId - 1, r, c), "fid", ""))))
        End Function

        ''' <summary>The value of the cell at row r, column c of the sheet at place sheet (from 0); def when it holds none.</summary>
        Public Function GetCellVal(ByVal sheet As Integer, ByVal r As Integer, ByVal c As Integer, ByVal def As String) As String
            Return CStr(PubWeb.getProp(Cell(sheet, r, c), "v", def))
        End Function

        Private Function Cell(ByVal sheet As Integer, ByVal r As Integer, ByVal c As Integer) As Hashtable
            Return CType(CType(moArrV(sheet), ArrayList)(r), ArrayList)(c)
        End Function
    End Class
End Namespace
