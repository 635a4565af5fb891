' Engine stand-in (continued): a template's fill rules (es_fillrule), as ESRules lists them for the web pages.
Imports ESCommon
Namespace ESCore

    Public Enum Enum_NodeTypeInfo
        nodetype_rule = 1
    End Enum

    ''' <summary>When a fill rule applies: esroAdd to a new case, esroEidt to a changed one (0: the filter takes both).</summary>
    Public Enum Enum_esRuleOp
        esroAdd = 1
        esroEidt = 2
    End Enum

    ''' <summary>Which rules ESRules.GetAll reads: those of the templates rtIds (comma-separated), at task wftId (0: any), for Op.</summary>
    Public Structure CESType_FilterRule
        Public rtIds As String
        Public RuleType As Enum_NodeTypeInfo
        Public wftId As Integer
        Public Op As Enum_esRuleOp
    End Structure

    ''' <summary>A fill rule: it fills field FldId with the value of Spec, an SQL expression over the fields F&lt;id&gt;.</summary>
    Public Class ESRule
        Public RuleId As Integer
        Public FldId As Integer
        Public Spec As String = ""
    End Class

    Public Class ESRules
        Inherits EngineList(Of ESRule)

        Private m_filter As CESType_FilterRule

        Public Sub setFilter(ByVal filter As CESType_FilterRule)
            m_filter = filter
        End Sub

        ''' <summary>Reads the rules that the filter takes, in their order.</summary>
        Public Function GetAll(ByVal p1 As Boolean) As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            For Each rtId As String In If(m_filter.rtIds, "").Split(","c)
                For Each r As DataRow In Store.Query("select id, fldId, spec from es_fillrule where rtId=@p0 and (wftId=0 or @p1=0 or wftId=@p1) and (op=0 or @p2=0 or op=@p2) order by id",
                                                     rtId, m_filter.wftId, CInt(m_filter.Op)).Rows
                    m_items.Add(New ESRule With {.RuleId = CInt(r("id")), .FldId = CInt(r("fldId")), .Spec = r("spec")})
                Next
            Next
            Return True
        End Function
    End Class

    Public Class ESRulesClass
        Inherits ESRules
    End Class

End Namespace
