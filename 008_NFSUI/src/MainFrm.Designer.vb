<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainFrm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.btnNewDir = New System.Windows.Forms.ToolStripButton()
        Me.btnRename = New System.Windows.Forms.ToolStripButton()
        Me.btnDelete = New System.Windows.Forms.ToolStripButton()
        Me.btnUpload = New System.Windows.Forms.ToolStripButton()
        Me.btnDownload = New System.Windows.Forms.ToolStripButton()
        Me.btnOpen = New System.Windows.Forms.ToolStripButton()
        Me.btnClose = New System.Windows.Forms.ToolStripButton()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.tvFolders = New System.Windows.Forms.TreeView()
        Me.ilTree = New System.Windows.Forms.ImageList(Me.components)
        Me.lstServers = New System.Windows.Forms.ListBox()
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.colName = New System.Windows.Forms.ColumnHeader()
        Me.colSize = New System.Windows.Forms.ColumnHeader()
        Me.colTime = New System.Windows.Forms.ColumnHeader()
        Me.ssMain = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsMain.SuspendLayout()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.ssMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsMain
        '
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRefresh, Me.btnNewDir, Me.btnRename, Me.btnDelete, Me.btnUpload, Me.btnDownload, Me.btnOpen, Me.btnClose})
        Me.tsMain.Name = "tsMain"
        Me.btnRefresh.Text = "Refresh"
        Me.btnNewDir.Text = "New folder"
        Me.btnRename.Text = "Rename"
        Me.btnDelete.Text = "Delete"
        Me.btnUpload.Text = "Upload"
        Me.btnDownload.Text = "Download"
        Me.btnOpen.Text = "Open"
        Me.btnClose.Text = "Close"
        Me.btnClose.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Panel1.Controls.Add(Me.tvFolders)
        Me.splitMain.Panel1.Controls.Add(Me.lstServers)
        Me.splitMain.Panel2.Controls.Add(Me.lvFiles)
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitMain.Size = New System.Drawing.Size(760, 413)
        Me.splitMain.SplitterDistance = 220
        '
        'lstServers
        '
        Me.lstServers.Dock = System.Windows.Forms.DockStyle.Top
        Me.lstServers.Height = 96
        Me.lstServers.IntegralHeight = False
        Me.lstServers.Name = "lstServers"
        '
        'tvFolders
        '
        Me.tvFolders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvFolders.HideSelection = False
        Me.tvFolders.ImageIndex = 0
        Me.tvFolders.ImageList = Me.ilTree
        Me.tvFolders.SelectedImageIndex = 0
        Me.tvFolders.Name = "tvFolders"
        '
        'ilTree: a folder shows ns-collapse while it is shut and ns-expand while it is open.
        '
        Me.ilTree.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilTree.Images.Add(My.Resources.ns_collapse)
        Me.ilTree.Images.Add(My.Resources.ns_expand)
        '
        'lvFiles
        '
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colSize, Me.colTime})
        Me.lvFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.HideSelection = False
        Me.lvFiles.LabelEdit = True
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.View = System.Windows.Forms.View.Details
        Me.colName.Text = "Name"
        Me.colName.Width = 240
        Me.colSize.Text = "Size"
        Me.colSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colSize.Width = 90
        Me.colTime.Text = "Modified"
        Me.colTime.Width = 160
        '
        'ssMain
        '
        Me.ssMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus})
        Me.ssMain.Name = "ssMain"
        Me.lblStatus.Spring = True
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MainFrm
        '
        Me.ClientSize = New System.Drawing.Size(760, 460)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.ssMain)
        Me.Controls.Add(Me.tsMain)
        Me.Name = "MainFrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "File servers"
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.ResumeLayout(False)
        Me.ssMain.ResumeLayout(False)
        Me.ssMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNewDir As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRename As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUpload As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDownload As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Friend WithEvents lstServers As System.Windows.Forms.ListBox
    Friend WithEvents tvFolders As System.Windows.Forms.TreeView
    Friend WithEvents ilTree As System.Windows.Forms.ImageList
    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents colTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents ssMain As System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
End Class
