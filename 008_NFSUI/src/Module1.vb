' Shared helpers and Win32 declarations for the file-browser user interface.
' OpenFileWithDefaultApp opens a file by trying several launchers in turn: xdg-open on Unix, then
' a process named EXCEL for .xls/.xlsx files, then ShellExecute, and finally the Open With dialog.
' GetFormatFileSize turns byte counts into the size text shown by both file record classes, and
' ListViewItemComparer sorts list columns using a direction flag kept in each column's Tag. The
' global g_oClnSettings is assigned by NFS_CUI.LogIn.
Imports System.IO
Imports System.Runtime.InteropServices

Module Module1

    ''' <summary>
    ''' Out buffer for SHGetFileInfo. The fixed 260- and 80-character fields match the native
    ''' layout, and CharSet.Auto pairs with the Declare Auto import so both sides agree on string
    ''' width. An hIcon returned with SHGFI_ICON must later be released with DestroyIcon.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure SHFILEINFO
        Dim hIcon As IntPtr '  : icon 
        Dim iIcon As Integer ' : icoIndex 
        Dim dwAttributes As Integer ' : SFGAO_ flags 
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Dim szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Dim szTypeName As String
    End Structure

    ''' <summary>
    ''' ANSI entry point. A return value above 32 means success, and smaller values are error codes
    ''' such as SE_ERR_NOASSOC.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Private Const SW_SHOWDEFAULT As Integer = 10
    Private Const SE_ERR_NOASSOC As Integer = 31

    Public Const SW_SHOW As Integer = 5
    ''' <summary>
    ''' Mask values for SHELLEXECUTEINFO.fMask when calling ShellExecuteEx.
    ''' </summary>
    Public Const SEE_MASK_INVOKEIDLIST = 12
    Public Const SEE_MASK_NOCLOSEPROCESS = &H40
    Public Const SEE_MASK_FLAG_NO_UI = &H400

    ''' <summary>
    ''' Passed by reference to ShellExecuteEx. cbSize must hold the marshalled size of this
    ''' structure before the call, and hProcess is only filled in when fMask includes
    ''' SEE_MASK_NOCLOSEPROCESS.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure SHELLEXECUTEINFO
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim hwnd As IntPtr
        Dim lpVerb As String
        Dim lpFile As String
        Dim lpParameters As String
        Dim lpDirectory As String
        Dim nShow As Integer
        Dim hInstApp As Integer
        Dim lpIDList As IntPtr
        Dim lpClass As String
        Dim hkeyClass As IntPtr
        Dim dwHotKey As Integer
        Dim hIcon As Integer
        Dim hProcess As IntPtr
    End Structure

    ''' <summary>
    ''' Returns False for any extension other than exactly .xls or .xlsx, so the caller goes on to
    ''' the shell. The comparison is case-sensitive, so .XLS also falls through. For a matching file
    ''' it starts EXCEL with the path in quotes so spaces survive. If the start throws, the message
    ''' box appears and True is still returned, so OpenFileWithDefaultApp makes no shell attempt
    ''' afterwards.
    ''' </summary>
    Private Function OpenExcelFile(ByVal FileName As String)
        Try
            Dim d As String = System.IO.Path.GetExtension(FileName)
            If d <> ".xls" And d <> ".xlsx" Then
                Return False
            End If
            System.Diagnostics.Process.Start("EXCEL", """" & FileName & """")
        Catch ex As Exception
            MsgBox("open the excel file[" & FileName & "]occur exception:" & ex.Message)
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Tries the launchers in a fixed order and stops at the first one that accepts the request.
    ''' True means a launch request was accepted.
    ''' </summary>
    Public Function OpenFileWithDefaultApp(ByVal lpFile As String) As Boolean
        ' Off Windows there is no shell32 (nor Excel): the desktop's xdg-open opens the file.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Try
                ' With UseShellExecute off, xdg-open is run directly as a program. A
                ' Win32Exception means it could not be started and is reported as False.
                Process.Start(New ProcessStartInfo("xdg-open", """" & lpFile & """") With {.UseShellExecute = False})
                Return True
            Catch ex As ComponentModel.Win32Exception
                Return False
            End Try
        End If
        If OpenExcelFile(lpFile) = True Then
            Return True
        End If

        ' Passing a null verb lets the shell run the file type's default action.
        Dim R As Integer = ShellExecute(0, Nothing, lpFile, Nothing, Nothing, SW_SHOWDEFAULT)

        If R > 32 Then
            Return True
        Else
            ' Error 31 means no program is associated with the extension. rundll32 with
            ' OpenAs_RunDLL then shows the Open With dialog for the file, with the path appended
            ' to the argument string without quotes.
            If R = SE_ERR_NOASSOC Then
                Dim tmpstr As String
                tmpstr = "SHELL32 OpenAs_RunDLL " & lpFile
                R = ShellExecute(0, "open", "rundll32.exe", tmpstr, Nothing, _
                    SW_SHOWDEFAULT)

                If R > 32 Then
                    Return True
                End If
            End If
            Return False
        End If
    End Function


    ''' <summary>
    ''' Splits a count of seconds into h/min/s text. 45 gives "45s" and 125 gives "2min 5s". 3725
    ''' takes Case Else: 3725 Mod 60 = 5 gives "5s", then 3725 \ 60 = 62 and 62 Mod 60 = 2 prepends
    ''' "2min ", then 62 \ 60 = 1 gives "1h 2min 5s". Hours are not capped, and negative input
    ''' throws.
    ''' </summary>
    Public Function GetFormatTime(ByVal second As Long) As String
        Dim mret As String = ""
        Select Case second
            Case Is < 0
                Throw New Exception("detected an invalidate time argument")
            Case Is < 60
                Return second & "s"
            Case Is < 3600
                Return second \ 60 & "min" & " " & second Mod 60 & "s"
            Case Else
                mret = second Mod 60 & "s"
                second = second \ 60
                mret = mret.Insert(0, second Mod 60 & "min ")
                second = second \ 60
                mret = second & "h " & mret
                Return mret
        End Select
    End Function

    ''' <summary>
    ''' Zero shows "0 KB", and 1 to 1023 bytes show "1 KB". Larger sizes are divided by 1024 until
    ''' below 1024, and the number of divisions picks the suffix. For 1536, one division gives 1.5
    ''' with suffixIndex 1, so the result is "1.5 KB". 5 * 1024^3 gives "5 GB". Negative sizes
    ''' throw.
    ''' </summary>
    Public Function GetFormatFileSize(ByVal size As Double) As String
        Dim suffix As String() = {"Byte", "KB", "MB", "GB", "TB"}
        Dim suffixIndex As Integer = 0
        Select Case size
            Case Is < 0
                Throw New Exception("Check the file size less than 0.")
            Case Is = 0
                Return "0 KB"
            Case Is < 1024
                Return "1 KB"
            Case Else

                While size >= 1024 And suffixIndex < suffix.Length
                    size /= 1024
                    suffixIndex += 1
                End While
        End Select

        ' After as many divisions as there are suffixes, the index points one past the array, so
        ' it is held at the last suffix.
        If suffixIndex = suffix.Length Then
            suffixIndex -= 1
        End If

        Return Math.Round(size, 2) & " " & suffix(suffixIndex)
    End Function



    ''' <summary>
    ''' Client settings shared across the component, created in NFS_CUI.LogIn from the optional user
    ''' name.
    ''' </summary>
    Public g_oClnSettings As NFSClnSettings
    Public Structure DOWNLOADFILE_TASK
        Public index As Integer
        Public OpenFile As Boolean
        Public Sub New(ByVal index As Integer, ByVal OpenFile As Boolean)
            Me.index = index
            Me.OpenFile = OpenFile
        End Sub

    End Structure
#Region "folder browser stuff"
    ''' <summary>
    ''' Two SendMessage overloads. The Integer form suits messages such as LVM_GETHEADER, whose
    ''' result is the header handle. The HDITEM form passes a header item structure by reference for
    ''' HDM_SETITEM.
    ''' </summary>
    Public Declare Auto Function SendMessage Lib "user32" _
        (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
            ByVal wParam As Integer, ByRef lParam As Integer) As Integer

    Public Declare Auto Function SendMessage Lib "user32" _
        (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
            ByVal wParam As Integer, ByRef lParam As Module1.HDITEM) As Integer

    Public Declare Auto Function ExtractIcon Lib "Shell32.dll" (ByVal hInst As IntPtr, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As IntPtr

    ' http://www.pinvoke.net/default.aspx/Consts.Windows_Messages#decompfile
    Public Const LVM_FIRST As Integer = &H1000 'ListView-Messages
    Public Const LVM_GETHEADER As Integer = LVM_FIRST + 31 '       (LVM_FIRST + 31)    /* lParam = 0 (Not used) */

    Public Const HDM_FIRST As Integer = &H1200
    ''' <summary>
    ''' Both names carry the same message value, HDM_FIRST + 12.
    ''' </summary>
    Public Const HDM_SETITEMW As Integer = &H1200 + 12
    Public Const HDM_SETITEM As Integer = &H1200 + 12

    Public Const HDI_FORMAT = &H4
    Public Const HDF_LEFT As Integer = &H0 ' 0000H
    Public Const HDF_RIGHT As Integer = &H1 ' 0001H
    Public Const HDF_CENTER As Integer = &H2 ' 0002H
    ''' <summary>
    ''' Sort-arrow flags for HDITEM.fmt. The control applies fmt only when mask includes HDI_FORMAT.
    ''' </summary>
    Public Const HDF_SORTUP As Integer = &H400 ' 0400H
    Public Const HDF_SORTDOWN As Integer = &H200 ' 0200H

    Public Const HDI_TEXT As Integer = &H2
    Public Const HDF_STRING As Integer = &H4000 'hd_item.type

    ''' <summary>
    ''' Managed layout of a header-control item, with fields in native order. mask tells the control
    ''' which fields to read.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure HDITEM
        Dim mask As UInteger '声明系统自动使用默认值
        Dim cxy As Integer
        Dim pszText As Integer
        Dim hbm As IntPtr
        Dim cchTextMax As Integer
        Dim fmt As Integer
        Dim lParam As Integer
        Dim iImage As Integer
        Dim iOrder As Integer
        Dim type As UInteger
        Dim pvFilter As Integer
    End Structure
#End Region
#Region "file icon stuff "
    ' Methods

    Public Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As Module1.SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As Integer


    ' Constants
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Public Const MAX_PATH As Integer = 260
    Public Const SHGFI_DISPLAYNAME As Integer = &H200
    Public Const SHGFI_ICON As Integer = &H100
    Public Const SHGFI_LARGEICON As Integer = 0
    Public Const SHGFI_TYPENAME As Integer = &H400

    ''' <summary>
    ''' Releases an icon handle, such as SHFILEINFO.hIcon after SHGetFileInfo with SHGFI_ICON.
    ''' </summary>
    Public Declare Auto Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Integer
    Public Declare Sub mouse_event Lib "user32" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As Integer)

    Public Const MOUSEEVENTF_ABSOLUTE As Integer = &H8000
    Public Const MOUSEEVENTF_LEFTDOWN As Integer = &H2
    Public Const MOUSEEVENTF_LEFTUP As Integer = &H4
    Public Const MOUSEEVENTF_MIDDLEDOWN As Integer = &H20
    Public Const MOUSEEVENTF_MIDDLEUP As Integer = &H40
    Public Const MOUSEEVENTF_MOVE As Integer = &H1
    Public Const MOUSEEVENTF_RIGHTDOWN As Integer = &H8

    ''' <summary>
    ''' Takes the structure by reference, so fields such as hInstApp and hProcess come back filled
    ''' in.
    ''' </summary>
    Declare Function ShellExecuteEx Lib "shell32.dll" _
     (ByRef SEI As SHELLEXECUTEINFO) As Long

#End Region

    ''' <summary>
    ''' Replaces each "@" in s, left to right, with the next parameter wrapped in square brackets.
    ''' For "copy @ to @" with "a" and "b", the first pass gives "copy [a] to @" and the second
    ''' gives "copy [a] to [b]". When the parameters outnumber the marks, it jumps straight to the
    ''' return. Surplus marks stay in the text.
    ''' </summary>
    Public Function rmFunc(ByVal s As String, ByVal ParamArray Params() As String) As String
        If IsArray(Params) Then
            Dim iP As Integer
            For iP = 0 To UBound(Params) Step 1
                Dim ipos As Integer = InStr(1, s, "@")
                If ipos > 0 Then
                    s = Mid(s, 1, ipos - 1) & "[" & Params(iP) & "]" & Mid(s, ipos + 1)
                Else
                    GoTo UnSubstituted
                End If
            Next
        End If
UnSubstituted:
        Return s
    End Function
    Public Enum operatorType
        MK = 0
        RM = 1
        DELFILE = 2
        UPLOAD = 3
        DOWNLOAD = 4
        RENAMEDIR = 5
        RENAMEFILE = 6
    End Enum
    ''' <summary>
    ''' Display record for a failed transfer. Type 0 gets the download-task label and any other
    ''' value gets the upload-task label. Str stores the percentage as text with a leading space for
    ''' non-negative numbers.
    ''' </summary>
    Public Class LoadFileErrorInfo
        Public OperationType As String
        Public ErrorDesc As String
        Public SourceFilePath As String
        Public CompletePercent As String
        Sub New(ByVal type As Integer, ByVal filename As String, ByVal err As String, ByVal percent As Double)
            OperationType = IIf(type = 0, "下载任务", "上传任务")
            SourceFilePath = filename
            ErrorDesc = err
            CompletePercent = Str(percent)
        End Sub

    End Class

    ''' <summary>
    ''' ToString returns name, so the object shows as the server's name wherever it is converted to
    ''' text.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class ServerObjectInfo
        Public name As String
        Public ip As String
        Public port As Short
        Public path As String
        Public creDir As String
        Public delDir As String
        Public renameDir As String
        Public creFile As String
        Public updFile As String
        Public deleteFile As String
        Public downloadFile As String
        Public listSub As String

        Sub New(Optional ByVal _name As String = "")
            name = _name
        End Sub
        Overrides Function ToString() As String
            Return name
        End Function
    End Class
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class FileObjectInfo
        Public Type As Short
        Public FullPath As String
        Public Size As Long = 0
        Sub New(ByVal _Type As Short, ByVal _FullPath As String)
            Type = _Type
            FullPath = _FullPath
            If Type = 1 Then
                Size = My.Computer.FileSystem.GetFileInfo(FullPath).Length
            End If

        End Sub
        Public ReadOnly Property GetSize() As String
            Get
                If Type = 0 Then
                    Return ""
                Else
                    Return GetFormatFileSize(Size)
                End If
            End Get
        End Property

        Public ReadOnly Property GetLastModifyTime() As DateTime
            Get
                If Type = 0 Then
                    Return My.Computer.FileSystem.GetDirectoryInfo(FullPath).LastWriteTime
                Else
                    Return My.Computer.FileSystem.GetFileInfo(FullPath).LastWriteTime
                End If
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Server-side entry whose fields all arrive as text. A type of "0" blanks the size. size is
    ''' converted to Double for GetFormatFileSize. The time fields hold OLE Automation date numbers
    ''' that FromOADate turns into DateTime.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class FileObjectInfo2
        Public server As ServerObjectInfo = Nothing
        Public name As String
        Public path As String
        Public type As String
        Public size As String
        Public ctime As String
        Public atime As String
        Public mtime As String
        Public ReadOnly Property GetSize() As String
            Get
                If type = "0" Then
                    Return ""
                Else
                    Return GetFormatFileSize(size)
                End If
            End Get
        End Property

        Public ReadOnly Property GetCreateTime() As String
            Get
                ' ctime is implicitly converted from string to Double, and the resulting DateTime
                ' is converted back to text in the current culture. Only GetLastWriteTime keeps
                ' the DateTime type.
                Return DateTime.FromOADate(ctime)
            End Get
        End Property

        Public ReadOnly Property GetLastAccessTime() As String
            Get
                Return DateTime.FromOADate(atime)
            End Get
        End Property
        Public ReadOnly Property GetLastModifyTime() As String
            Get
                Return DateTime.FromOADate(mtime)
            End Get
        End Property
        Public ReadOnly Property GetLastWriteTime() As DateTime
            Get
                Return DateTime.FromOADate(mtime)
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Sorts ListView rows by the column given at construction, which defaults to 0. Column 1
    ''' compares Long values stored in the sub-item Tag, column 2 parses the sub-item text as dates,
    ''' and other columns compare text. Any conversion failure shows a message box and returns 0, so
    ''' the pair is treated as equal.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class ListViewItemComparer
        Implements System.Collections.IComparer
        Private col As Integer

        Public Sub New()
            col = 0
        End Sub

        Public Sub New(ByVal column As Integer)
            col = column
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
           Implements System.Collections.IComparer.Compare

            Dim ret As Integer
            Try
                If col = 1 Then
                    ' A True Tag sorts ascending, and swapping x and y sorts descending. CBool of
                    ' an unset Tag is False, so such a column sorts descending.
                    If CBool(CType(x, ListViewItem).ListView.Columns.Item(col).Tag) Then
                        ret = CLng(CType(x, ListViewItem).SubItems(col).Tag).CompareTo(CLng(CType(y, ListViewItem).SubItems(col).Tag))
                    Else
                        ret = CLng(CType(y, ListViewItem).SubItems(col).Tag).CompareTo(CLng(CType(x, ListViewItem).SubItems(col).Tag))
                    End If
                ElseIf col = 2 Then
                    If CBool(CType(x, ListViewItem).ListView.Columns.Item(col).Tag) Then
                        ret = CDate(CType(x, ListViewItem).SubItems(col).Text).CompareTo(CDate(CType(y, ListViewItem).SubItems(col).Text))
                    Else
                        ret = CDate(CType(y, ListViewItem).SubItems(col).Text).CompareTo(CDate(CType(x, ListViewItem).SubItems(col).Text))
                    End If
                Else
                    If CBool(CType(x, ListViewItem).ListView.Columns.Item(col).Tag) Then
                        ret = String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
                    Else
                        ret = String.Compare(CType(y, ListViewItem).SubItems(col).Text, CType(x, ListViewItem).SubItems(col).Text)
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Return ret
        End Function
    End Class

End Module
