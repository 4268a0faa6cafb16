<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Components IsNot Nothing Then
                Components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Friend Components As System.ComponentModel.IContainer

    Friend WithEvents ResultsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents FolderDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ProgressIndicator As System.Windows.Forms.ProgressBar
    Friend WithEvents FileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents ExitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainTabs As System.Windows.Forms.TabControl
    Friend WithEvents FilesTab As System.Windows.Forms.TabPage
    Friend WithEvents ReportsTab As System.Windows.Forms.TabPage
    Friend WithEvents WorkbookCountLabel As System.Windows.Forms.Label
    Friend WithEvents WorkbookCountBox As System.Windows.Forms.TextBox
    Friend WithEvents ProcessedLabel As System.Windows.Forms.Label
    Friend WithEvents RemoveSelectedButton As System.Windows.Forms.Button
    Friend WithEvents WorkbooksProcessedBox As System.Windows.Forms.TextBox
    Friend WithEvents AddFilesButton As System.Windows.Forms.Button
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents AddFolderButton As System.Windows.Forms.Button
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents LinkReportsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LicenseLabel As System.Windows.Forms.Label
    Friend WithEvents LicenseInfoBox As System.Windows.Forms.TextBox
    Friend WithEvents TrialPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents TrialAlertLabel As System.Windows.Forms.Label
    Friend WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents TreeTab As System.Windows.Forms.TabPage
    Friend WithEvents ReportTree As System.Windows.Forms.TreeView
    Friend WithEvents TreeMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents CollapseTreeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CurrentWorkbookLabel As System.Windows.Forms.Label
    Friend WithEvents RemoveAllButton As System.Windows.Forms.Button
    Friend WithEvents CurrentWorkbookBox As System.Windows.Forms.TextBox
    Friend WithEvents ToggleNoLinksMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TraceWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents DefaultColumnsButton As System.Windows.Forms.Button
    Friend WithEvents AutofitColumnsButton As System.Windows.Forms.Button
    Friend WithEvents ExpandTreeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColorKeyMenuItem As ToolStripMenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Components = New System.ComponentModel.Container()
        Me.ResultsGrid = New System.Windows.Forms.DataGridView()
        Me.FolderDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.ProgressIndicator = New System.Windows.Forms.ProgressBar()
        Me.FileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.ExitMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuitMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainTabs = New System.Windows.Forms.TabControl()
        Me.FilesTab = New System.Windows.Forms.TabPage()
        Me.ReportsTab = New System.Windows.Forms.TabPage()
        Me.WorkbookCountLabel = New System.Windows.Forms.Label()
        Me.WorkbookCountBox = New System.Windows.Forms.TextBox()
        Me.ProcessedLabel = New System.Windows.Forms.Label()
        Me.RemoveSelectedButton = New System.Windows.Forms.Button()
        Me.WorkbooksProcessedBox = New System.Windows.Forms.TextBox()
        Me.AddFilesButton = New System.Windows.Forms.Button()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.AddFolderButton = New System.Windows.Forms.Button()
        Me.StartButton = New System.Windows.Forms.Button()
        Me.LinkReportsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LicenseLabel = New System.Windows.Forms.Label()
        Me.LicenseInfoBox = New System.Windows.Forms.TextBox()
        Me.TrialPictureBox = New System.Windows.Forms.PictureBox()
        Me.TrialAlertLabel = New System.Windows.Forms.Label()
        Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.TreeTab = New System.Windows.Forms.TabPage()
        Me.ReportTree = New System.Windows.Forms.TreeView()
        Me.TreeMenu = New System.Windows.Forms.MenuStrip()
        Me.CollapseTreeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CurrentWorkbookLabel = New System.Windows.Forms.Label()
        Me.RemoveAllButton = New System.Windows.Forms.Button()
        Me.CurrentWorkbookBox = New System.Windows.Forms.TextBox()
        Me.ToggleNoLinksMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TraceWorker = New System.ComponentModel.BackgroundWorker()
        Me.DefaultColumnsButton = New System.Windows.Forms.Button()
        Me.AutofitColumnsButton = New System.Windows.Forms.Button()
        Me.ExpandTreeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColorKeyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenu.SuspendLayout()
        Me.MainTabs.SuspendLayout()
        Me.FilesTab.SuspendLayout()
        Me.ReportsTab.SuspendLayout()
        Me.TreeTab.SuspendLayout()
        Me.TreeMenu.SuspendLayout()
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrialPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitMenuItem, Me.LinkReportsMenuItem, Me.ColorKeyMenuItem, Me.HelpMenuItem})
        Me.MainMenu.Name = "MainMenu"
        '
        'ExitMenuItem
        '
        Me.ExitMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.QuitMenuItem})
        Me.ExitMenuItem.Name = "ExitMenuItem"
        Me.ExitMenuItem.Text = "&File"
        '
        'QuitMenuItem
        '
        Me.QuitMenuItem.Name = "QuitMenuItem"
        Me.QuitMenuItem.Text = "&Quit"
        '
        'LinkReportsMenuItem
        '
        Me.LinkReportsMenuItem.Name = "LinkReportsMenuItem"
        Me.LinkReportsMenuItem.Text = "&Link Reports"
        '
        'ColorKeyMenuItem
        '
        Me.ColorKeyMenuItem.Name = "ColorKeyMenuItem"
        Me.ColorKeyMenuItem.Text = "&Color Key"
        '
        'HelpMenuItem
        '
        Me.HelpMenuItem.Name = "HelpMenuItem"
        Me.HelpMenuItem.Text = "&Help"
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Location = New System.Drawing.Point(12, 30)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(120, 60)
        '
        'LicenseLabel
        '
        Me.LicenseLabel.AutoSize = True
        Me.LicenseLabel.Location = New System.Drawing.Point(140, 32)
        Me.LicenseLabel.Name = "LicenseLabel"
        Me.LicenseLabel.Text = "Licensed To:"
        '
        'LicenseInfoBox
        '
        Me.LicenseInfoBox.Location = New System.Drawing.Point(140, 50)
        Me.LicenseInfoBox.Multiline = True
        Me.LicenseInfoBox.Name = "LicenseInfoBox"
        Me.LicenseInfoBox.ReadOnly = True
        Me.LicenseInfoBox.Size = New System.Drawing.Size(400, 40)
        '
        'TrialPictureBox
        '
        Me.TrialPictureBox.Location = New System.Drawing.Point(560, 30)
        Me.TrialPictureBox.Name = "TrialPictureBox"
        Me.TrialPictureBox.Size = New System.Drawing.Size(48, 48)
        Me.TrialPictureBox.Visible = False
        '
        'TrialAlertLabel
        '
        Me.TrialAlertLabel.AutoSize = True
        Me.TrialAlertLabel.ForeColor = System.Drawing.Color.Red
        Me.TrialAlertLabel.Location = New System.Drawing.Point(612, 46)
        Me.TrialAlertLabel.Name = "TrialAlertLabel"
        Me.TrialAlertLabel.Text = "TRIAL VERSION"
        Me.TrialAlertLabel.Visible = False
        '
        'MainTabs
        '
        Me.MainTabs.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.MainTabs.Controls.Add(Me.FilesTab)
        Me.MainTabs.Controls.Add(Me.ReportsTab)
        Me.MainTabs.Controls.Add(Me.TreeTab)
        Me.MainTabs.Location = New System.Drawing.Point(12, 100)
        Me.MainTabs.Name = "MainTabs"
        Me.MainTabs.Size = New System.Drawing.Size(776, 488)
        '
        'FilesTab
        '
        Me.FilesTab.Size = New System.Drawing.Size(768, 462)
        Me.FilesTab.Controls.Add(Me.ResultsGrid)
        Me.FilesTab.Controls.Add(Me.AddFilesButton)
        Me.FilesTab.Controls.Add(Me.AddFolderButton)
        Me.FilesTab.Controls.Add(Me.RemoveSelectedButton)
        Me.FilesTab.Controls.Add(Me.RemoveAllButton)
        Me.FilesTab.Controls.Add(Me.DefaultColumnsButton)
        Me.FilesTab.Controls.Add(Me.AutofitColumnsButton)
        Me.FilesTab.Controls.Add(Me.WorkbookCountLabel)
        Me.FilesTab.Controls.Add(Me.WorkbookCountBox)
        Me.FilesTab.Name = "FilesTab"
        Me.FilesTab.Text = "Workbooks"
        '
        'ResultsGrid
        '
        Me.ResultsGrid.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ResultsGrid.AllowUserToAddRows = False
        Me.ResultsGrid.Location = New System.Drawing.Point(6, 6)
        Me.ResultsGrid.Name = "ResultsGrid"
        Me.ResultsGrid.ReadOnly = True
        Me.ResultsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ResultsGrid.Size = New System.Drawing.Size(756, 394)
        '
        'AddFilesButton
        '
        Me.AddFilesButton.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.AddFilesButton.Location = New System.Drawing.Point(6, 420)
        Me.AddFilesButton.Name = "AddFilesButton"
        Me.AddFilesButton.Size = New System.Drawing.Size(100, 30)
        Me.AddFilesButton.Text = "Add Files"
        '
        'AddFolderButton
        '
        Me.AddFolderButton.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.AddFolderButton.Location = New System.Drawing.Point(112, 420)
        Me.AddFolderButton.Name = "AddFolderButton"
        Me.AddFolderButton.Size = New System.Drawing.Size(100, 30)
        Me.AddFolderButton.Text = "Add Folder"
        '
        'RemoveSelectedButton
        '
        Me.RemoveSelectedButton.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.RemoveSelectedButton.Location = New System.Drawing.Point(218, 420)
        Me.RemoveSelectedButton.Name = "RemoveSelectedButton"
        Me.RemoveSelectedButton.Size = New System.Drawing.Size(110, 30)
        Me.RemoveSelectedButton.Text = "Remove Selected"
        '
        'RemoveAllButton
        '
        Me.RemoveAllButton.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.RemoveAllButton.Location = New System.Drawing.Point(334, 420)
        Me.RemoveAllButton.Name = "RemoveAllButton"
        Me.RemoveAllButton.Size = New System.Drawing.Size(100, 30)
        Me.RemoveAllButton.Text = "Remove All"
        '
        'DefaultColumnsButton
        '
        Me.DefaultColumnsButton.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.DefaultColumnsButton.Location = New System.Drawing.Point(440, 420)
        Me.DefaultColumnsButton.Name = "DefaultColumnsButton"
        Me.DefaultColumnsButton.Size = New System.Drawing.Size(110, 30)
        Me.DefaultColumnsButton.Text = "Default Columns"
        '
        'AutofitColumnsButton
        '
        Me.AutofitColumnsButton.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.AutofitColumnsButton.Location = New System.Drawing.Point(556, 420)
        Me.AutofitColumnsButton.Name = "AutofitColumnsButton"
        Me.AutofitColumnsButton.Size = New System.Drawing.Size(110, 30)
        Me.AutofitColumnsButton.Text = "Autofit Columns"
        '
        'WorkbookCountLabel
        '
        Me.WorkbookCountLabel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WorkbookCountLabel.AutoSize = True
        Me.WorkbookCountLabel.Location = New System.Drawing.Point(672, 404)
        Me.WorkbookCountLabel.Name = "WorkbookCountLabel"
        Me.WorkbookCountLabel.Text = "Workbooks:"
        '
        'WorkbookCountBox
        '
        Me.WorkbookCountBox.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WorkbookCountBox.Location = New System.Drawing.Point(672, 424)
        Me.WorkbookCountBox.Name = "WorkbookCountBox"
        Me.WorkbookCountBox.ReadOnly = True
        Me.WorkbookCountBox.Size = New System.Drawing.Size(90, 20)
        '
        'ReportsTab
        '
        Me.ReportsTab.Size = New System.Drawing.Size(768, 462)
        Me.ReportsTab.Controls.Add(Me.StartButton)
        Me.ReportsTab.Controls.Add(Me.CancelButton)
        Me.ReportsTab.Controls.Add(Me.ProgressIndicator)
        Me.ReportsTab.Controls.Add(Me.ProcessedLabel)
        Me.ReportsTab.Controls.Add(Me.WorkbooksProcessedBox)
        Me.ReportsTab.Controls.Add(Me.CurrentWorkbookLabel)
        Me.ReportsTab.Controls.Add(Me.CurrentWorkbookBox)
        Me.ReportsTab.Controls.Add(Me.StatusLabel)
        Me.ReportsTab.Name = "ReportsTab"
        Me.ReportsTab.Text = "Trace Links"
        '
        'StartButton
        '
        Me.StartButton.Location = New System.Drawing.Point(12, 12)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(100, 30)
        Me.StartButton.Text = "Start"
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(118, 12)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(100, 30)
        Me.CancelButton.Text = "Cancel"
        '
        'ProgressIndicator
        '
        Me.ProgressIndicator.Location = New System.Drawing.Point(12, 56)
        Me.ProgressIndicator.Name = "ProgressIndicator"
        Me.ProgressIndicator.Size = New System.Drawing.Size(740, 24)
        '
        'ProcessedLabel
        '
        Me.ProcessedLabel.AutoSize = True
        Me.ProcessedLabel.Location = New System.Drawing.Point(12, 96)
        Me.ProcessedLabel.Name = "ProcessedLabel"
        Me.ProcessedLabel.Text = "Workbooks Processed:"
        '
        'WorkbooksProcessedBox
        '
        Me.WorkbooksProcessedBox.Location = New System.Drawing.Point(150, 92)
        Me.WorkbooksProcessedBox.Name = "WorkbooksProcessedBox"
        Me.WorkbooksProcessedBox.ReadOnly = True
        Me.WorkbooksProcessedBox.Size = New System.Drawing.Size(80, 20)
        '
        'CurrentWorkbookLabel
        '
        Me.CurrentWorkbookLabel.AutoSize = True
        Me.CurrentWorkbookLabel.Location = New System.Drawing.Point(12, 128)
        Me.CurrentWorkbookLabel.Name = "CurrentWorkbookLabel"
        Me.CurrentWorkbookLabel.Text = "Current Workbook:"
        '
        'CurrentWorkbookBox
        '
        Me.CurrentWorkbookBox.Location = New System.Drawing.Point(150, 124)
        Me.CurrentWorkbookBox.Name = "CurrentWorkbookBox"
        Me.CurrentWorkbookBox.ReadOnly = True
        Me.CurrentWorkbookBox.Size = New System.Drawing.Size(602, 20)
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(12, 160)
        Me.StatusLabel.Name = "StatusLabel"
        '
        'TreeTab
        '
        Me.TreeTab.Size = New System.Drawing.Size(768, 462)
        Me.TreeTab.Controls.Add(Me.ReportTree)
        Me.TreeTab.Controls.Add(Me.TreeMenu)
        Me.TreeTab.Name = "TreeTab"
        Me.TreeTab.Text = "Link Tree"
        '
        'TreeMenu
        '
        Me.TreeMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CollapseTreeMenuItem, Me.ExpandTreeMenuItem, Me.ToggleNoLinksMenuItem})
        Me.TreeMenu.Name = "TreeMenu"
        '
        'CollapseTreeMenuItem
        '
        Me.CollapseTreeMenuItem.Name = "CollapseTreeMenuItem"
        Me.CollapseTreeMenuItem.Text = "Collapse"
        '
        'ExpandTreeMenuItem
        '
        Me.ExpandTreeMenuItem.Name = "ExpandTreeMenuItem"
        Me.ExpandTreeMenuItem.Text = "Expand"
        '
        'ToggleNoLinksMenuItem
        '
        Me.ToggleNoLinksMenuItem.Name = "ToggleNoLinksMenuItem"
        Me.ToggleNoLinksMenuItem.Text = "Toggle No Links"
        '
        'ReportTree
        '
        Me.ReportTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTree.Name = "ReportTree"
        '
        'TraceWorker
        '
        Me.TraceWorker.WorkerReportsProgress = True
        Me.TraceWorker.WorkerSupportsCancellation = True
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.MainTabs)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.Controls.Add(Me.LicenseLabel)
        Me.Controls.Add(Me.LicenseInfoBox)
        Me.Controls.Add(Me.TrialPictureBox)
        Me.Controls.Add(Me.TrialAlertLabel)
        Me.Controls.Add(Me.MainMenu)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "frmMain"
        Me.Text = "Workbook Link Tracer"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.TreeMenu.ResumeLayout(False)
        Me.TreeMenu.PerformLayout()
        Me.FilesTab.ResumeLayout(False)
        Me.FilesTab.PerformLayout()
        Me.ReportsTab.ResumeLayout(False)
        Me.ReportsTab.PerformLayout()
        Me.TreeTab.ResumeLayout(False)
        Me.TreeTab.PerformLayout()
        Me.MainTabs.ResumeLayout(False)
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrialPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
