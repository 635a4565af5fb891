' Stand-in for the engine's ESCore library (continued): the rule agent (ESRuleAgent), which applies a template's rule
' (es_rtdyn: an SQL expression over the fields F<id>) to an open workbook, with the values of the rule's variables that
' the web pages put into the per-session local database (local.sql: rule_var, by the book's kk).
Imports ESCommon

Namespace ESCore

    Partial Public Class ESxlField
        ''' <summary>The field's dynamic rule (es_rtdyn.opCond), "" when it has none.</summary>
        Public opCondSpec As String = ""
    End Class

    Public Class ESRuleAgent
        Inherits EngineObject

        Private m_localDBKey As String = ""
        Private m_kk As String = ""

        Public Sub connect(ByVal state As CESType_ConnState, Optional ByVal localDBKey As Object = "")
            conn(state)
            m_localDBKey = CStr(localDBKey)
        End Sub

        ''' <summary>Makes the agent apply rules to the book kk of template rtId.</summary>
        Public Function initForApply(ByVal rtId As String, ByVal userId As String, ByVal rcId As String, ByVal kk As String, ByVal wftName As String, ByVal tabsProp As Object, Optional ByVal p7 As Object = Nothing) As Boolean
            ClearErr()
            m_kk = kk
            Return True
        End Function

        ''' <summary>The variables of rule spec: the fields F&lt;id&gt; that it names, comma-separated.</summary>
        Public Function getRepVar(ByVal spec As String) As String
            Return String.Join(",", Text.RegularExpressions.Regex.Matches(If(spec, ""), "\bF\d+\b").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Value).Distinct())
        End Function

        ''' <summary>The value of rule spec, with its variables' values from the local rule_var rows of the book, as a one-row recordset.</summary>
        Public Function ApplySimple(ByVal spec As String, Optional ByVal p2 As Object = Nothing, Optional ByVal p3 As Object = Nothing, Optional ByVal p4 As Integer = 0,
                                    Optional ByVal p5 As Integer = 0, Optional ByVal p6 As String = "", Optional ByVal p7 As String = "", Optional ByVal p8 As String = "", Optional ByVal p9 As Integer = 0) As IRecordset
            ClearErr()
            Dim vars As String() = getRepVar(spec).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim cols As String = String.Join(", ", vars.Select(Function(v) "max(case name when '" & v & "' then v end) as " & v))
            Dim sql As String = "select (" & spec & ")" & If(vars.Length = 0, "", " from (select " & cols & " from rule_var where kk=@p0)")
            Try
                Using c As Mono.Data.Sqlite.SqliteConnection = Store.OpenLocal(m_localDBKey)
                    Dim t As New DataTable
                    Using rd = Store.Command(c, sql, New Object() {m_kk}).ExecuteReader()
                        t.Load(rd)
                    End Using
                    Return New Recordset(t)
                End Using
            Catch ex As Exception
                Fail(24684, "The rule cannot be applied: " & ex.Message)
                Return Nothing
            End Try
        End Function
    End Class

End Namespace
