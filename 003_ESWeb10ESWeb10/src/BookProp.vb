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
    ''' <summary>A case not saved yet (it has no RcId).</summary>
    Public Property IsNew As Boolean
    ''' <summary>Opened to be kept as a temporary work item.</summary>
    Public Property isTemp As Boolean
    ''' <summary>The work item's process instance and task (id and name), when the book is a work item's step.</summary>
    Public Property piId As String = ""
    Public Property wftId As String = ""
    Public Property wftName As String = ""
    Public Property bWiIsReadOnly As Boolean
    Public Property bSaveRetData As Boolean
    Public Property bLogoutAfterCommit As Boolean
    Public Property canPrintCase As Boolean
    ''' <summary>The template's name (set when the book is opened).</summary>
    Public Property RtName As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal isReadOnly As Boolean, ByVal rtId As String, ByVal rcId As String, ByVal wiId As String, ByVal isTemp As Boolean)
        Me.IsReadOnly = isReadOnly
        Me.RtId = rtId
        Me.RcId = rcId
        Me.WiId = wiId
        Me.isTemp = isTemp
        Me.IsNew = String.IsNullOrEmpty(rcId)
        kk = Guid.NewGuid().ToString("N")
    End Sub
End Class
