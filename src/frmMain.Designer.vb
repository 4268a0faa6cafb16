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
    Friend WithEvents Worker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents DefaultColumnsButton As System.Windows.Forms.Button
    Friend WithEvents AutofitColumnsButton As System.Windows.Forms.Button
    Friend WithEvents ExpandTreeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColorKeyMenuItem As ToolStripMenuItem
End Class
