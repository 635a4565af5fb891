''' <summary>
''' Client settings of the user that NFS_CUI.LogIn names: the folder that MainFrm downloads into.
''' </summary>
Class NFSClnSettings
    Public DownloadPath As String

    Sub New(ByVal userName As String)
        DownloadPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "NFS Downloads", userName)
    End Sub
End Class
