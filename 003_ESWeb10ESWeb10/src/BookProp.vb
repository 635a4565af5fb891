''' <summary>
''' The keys and state of a workbook that a user has open: its template (RtId), record (RcId), work
''' item (WiId) and the session key kk under which its data is held.
''' </summary>
<Serializable()>
Public Class BookProp
    Public Property RtId As String
    Public Property RcId As String
    Public Property WiId As String
    Public Property kk As String
    Public Property IsReadOnly As Boolean
End Class
