''' <summary>A cell of an open workbook (a Hashtable in BookData.ArrV): the attributes that its td carries to the form's script.</summary>
Public Class cell
    Public Shared ReadOnly moAtts() As String = {"fid", "s"}
End Class

''' <summary>What a cell shows (its "bt"): text, a picture, a link to a case, or a link to a URL.</summary>
Public Enum BlockType
    BlockTypeNull = 0
    BlockTypeIMG = 1
    BlockTypeHref = 2
    BlockTypeHrefForUrl = 3
End Enum
