''' <summary>The workbook model's fields, tables and their places, as the fingerprint check of a field reads them.</summary>
Partial Public Class xlField
    Public Parent As xlTable
    Public Id As Long
    Public FldName As String = ""
    ''' <summary>Whose fingerprint the field asks for, and for FpMatchSpecValue the field whose cell names the user.</summary>
    Public ScopeOfFpMatch As ESCore.CESEnum_ScopeOfFpMatch
    Public RtfIdForFpMatch As Integer
    ''' <summary>What the form's script does with a match or a failed one (the template model holds none: 0 and "").</summary>
    Public RtnTypeOnFpMatched As Integer
    Public RtnOnFpMatched As String
    Public RtnOnFpMatchFail As String

    Public ReadOnly Property LocalName As String
        Get
            Return MakeLocalName(Id)
        End Get
    End Property
End Class

Partial Public Class xlTable
    ''' <summary>The place of the table's sheet in the workbook's cells (BookData.ArrV), from 1.</summary>
    Public SheetId As Integer

    Public ReadOnly Property LocalName As String
        Get
            Return MakeLocalName(tabId)
        End Get
    End Property
End Class

Partial Public Class xlTables
    ''' <summary>The field with id rtfId, or Nothing.</summary>
    Public Function GetFld(ByVal rtfId As Long) As xlField
        For Each t As xlTable In Tables.Values
            Dim f As xlField = t.item(xlField.MakeLocalName(rtfId))
            If f IsNot Nothing Then Return f
        Next
        Return Nothing
    End Function
End Class
