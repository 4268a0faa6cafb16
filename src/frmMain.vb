''' <summary>
''' Traces links for the workbooks listed in WorkbookTable and shows the results as a tree. The user
''' adds workbooks with the file and folder dialogs and removes them by selection or all at once.
''' StartButton_Click creates Excel, records the Excel processes it started, turns off macros and
''' alerts, and starts TraceWorker. DoWork traces each workbook on a background thread using the
''' shared ExcelApp, and ProgressChanged copies CurrentPath and CheckedCount into the form.
''' RunWorkerCompleted restores and quits Excel, writes the results, and builds the tree from
''' TreeViewLinksTable through AddTreeNodes; IsProcessing is True only from the start of a run to
''' its completion.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' True between StartButton_Click and the end of RunWorkerCompleted. FormClosing relies on it
    ''' to know that ExcelApp is live.
    ''' </summary>
    Friend IsProcessing As Boolean
    ''' <summary>
    ''' When False, ShowLinkTree passes NoLinksOnly = True, so top-level workbooks with status
    ''' "&lt;NO LINKS&gt;" or "&lt;OK&gt;&lt;NO LINKS&gt;" are skipped.
    ''' </summary>
    Friend ShowNoLinks As Boolean

    ''' <summary>
    ''' Created in StartButton_Click and set back to Nothing in RunWorkerCompleted, so it holds an
    ''' instance only during a run.
    ''' </summary>
    Friend ExcelApp As Microsoft.Office.Interop.Excel.Application = Nothing
    ''' <summary>
    ''' Keeps the process IDs saved at start, so RunWorkerCompleted can kill them when
    ''' cfgKillHungProcesses is "True".
    ''' </summary>
    Friend AutomationHelper As clsLibraryEFT.AutomationControl
    ''' <summary>
    ''' Excel's own AutomationSecurity value, read before it is forced off and put back in
    ''' RunWorkerCompleted before Quit.
    ''' </summary>
    Friend MacroSecurity As Microsoft.Office.Core.MsoAutomationSecurity = 0
    Friend StartTime As DateTime
    ''' <summary>
    ''' Written by the worker thread and read on the UI thread by ProgressChanged.
    ''' </summary>
    Friend CurrentPath As String

    Private Sub QuitMenuItem_Click(sender As Object, e As EventArgs) Handles QuitMenuItem.Click
        Close()
    End Sub

    Private Sub RemoveSelectedButton_Click(sender As Object, e As EventArgs) Handles RemoveSelectedButton.Click
        RemoveWorkbooks(False)
    End Sub

    Private Sub LinkReportsMenuItem_Click(sender As Object, e As EventArgs) Handles LinkReportsMenuItem.Click
        LinkTracerUtil.LaunchAccessRuntime()
    End Sub

    ''' <summary>
    ''' Adds as children of Node the rows whose ParentID equals ParentRecordID, then recurses with
    ''' each row's RecordID. NoLinksOnly applies only to this first level because the recursive call
    ''' passes False.
    ''' </summary>
    Private Sub AddTreeNodes(ByVal ParentRecordID As Integer, ByRef Node As TreeNode, Optional ByVal DisplayStatus As Boolean = True, Optional ByVal NoLinksOnly As Boolean = False)
        ' A ParentID of 0 marks the top level, which is what ShowLinkTree passes. Sorting by
        ' ReportName puts siblings in alphabetical order.
        Dim sFilter As String = "ParentID = " & ParentRecordID.ToString()
        Dim sSort As String = "ReportName ASC"
        Dim dr As DataRow
        Dim drv As DataRow()

        Dim NewNode As TreeNode
        Dim newline As String
        Dim statusline As String

        'Get all workbooks in this to the current tree node
        drv = TracerState.TreeViewLinksTable.Select(sFilter, sSort)

        For Each dr In drv
            ' The leading space separates name and status in the node text. An empty Status leaves
            ' only " ", which trims to empty and gets OkColor.
            statusline = " " & dr("Status")

            newline = dr("ReportName") & statusline

            ' Only exact matches are skipped, so a status such as "<NO LINKS><NOT IN LIST>" is
            ' still shown.
            If NoLinksOnly Then
                If dr("Status") = "<NO LINKS>" Then : Continue For
                ElseIf dr("Status") = "<OK><NO LINKS>" Then : Continue For
                End If
            End If

            NewNode = New TreeNode(newline)

            ' Any non-empty status outside the six listed values is an error. For example,
            ' "<OK><NO LINKS>" gives InfoColor, while "<OK>" and an empty status give OkColor.
            If statusline.Trim().Length > 0 _
            AndAlso statusline.Trim() <> "<NOT IN LIST>" _
            AndAlso statusline.Trim() <> "<OK><NOT IN LIST>" _
            AndAlso statusline.Trim() <> "<OK><NO LINKS>" _
            AndAlso statusline.Trim() <> "<OK><NO LINKS><NOT IN LIST>" _
            AndAlso statusline.Trim() <> "<NO LINKS>" _
            AndAlso statusline.Trim() <> "<OK>" Then
                NewNode.ForeColor = TracerState.ErrorColor
            Else
                If statusline.Trim() = "<NOT IN LIST>" _
                OrElse statusline.Trim() = "<OK><NOT IN LIST>" _
                OrElse statusline.Trim() = "<OK><NO LINKS>" _
                OrElse statusline.Trim() = "<OK><NO LINKS><NOT IN LIST>" _
                OrElse statusline.Trim() = "<NO LINKS>" Then
                    NewNode.ForeColor = TracerState.InfoColor
                Else : NewNode.ForeColor = TracerState.OkColor
                End If
            End If

            Node.Nodes.Add(NewNode)
            ' Each child's RecordID becomes the next ParentID filter, so depth follows the
            ' ParentID chain and stops at rows with no children.
            AddTreeNodes(CInt(dr("RecordID")), NewNode, DisplayStatus, False)
        Next

    End Sub

    Private Sub TraceWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles TraceWorker.DoWork
        Dim BGW As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)

        Dim dr As DataRow
        Dim Caption As Object = Nothing
        Dim pctComplete As Integer = 0
        ' The total is taken once at the start. The grid controls that change WorkbookTable are
        ' disabled for the whole run.
        Dim TotalCount As Long = TracerState.WorkbookTable.Rows.Count
        Dim Canceled As Boolean = False

        For Each dr In TracerState.WorkbookTable.Rows
            ' Each workbook's trace starts with an empty VisitedLinks set.
            TracerState.VisitedLinks.Clear()
            Dim CurrentDocument As String = dr("Workbook").ToString()
            CurrentPath = CurrentDocument
            Caption = 0

            ' CheckedCount is not reset here, so the percentage counts every workbook traced so far
            ' against this run's total. "/" divides as Double and the Integer assignment rounds,
            ' so 1 of 3 gives 33.
            pctComplete = (TracerState.CheckedCount / TotalCount) * 100

            ' CheckedCount can go past TotalCount across runs, so the value passed to
            ' ReportProgress is capped at 100.
            If pctComplete > 100 Then : pctComplete = 100
            End If

            ' Reported before tracing, so the UI shows the workbook now being traced.
            BGW.ReportProgress(pctComplete, Caption)

            ' Runs against the Excel instance created on the UI thread in StartButton_Click.
            LinkTracerUtil.TraceWorkbookLinks(CurrentDocument, 0, ExcelApp)

            TracerState.CheckedCount += 1

            pctComplete = (TracerState.CheckedCount / TotalCount) * 100

            If pctComplete > 100 Then : pctComplete = 100
            End If

            BGW.ReportProgress(pctComplete)

            ' Cancellation is checked only after a workbook finishes, so a cancel waits for the
            ' current trace to end.
            If BGW.CancellationPending Then
                Canceled = True
                Exit For
            End If
        Next

        ' A cancelled run leaves the bar at its last value instead of 100.
        If Not Canceled Then

            pctComplete = 100

            BGW.ReportProgress(pctComplete)
        End If
    End Sub

    Private Sub RemoveAllButton_Click(sender As Object, e As EventArgs) Handles RemoveAllButton.Click
        RemoveWorkbooks(True)
    End Sub

    Private Sub DefaultColumnsButton_Click(sender As Object, e As EventArgs) Handles DefaultColumnsButton.Click
        SetColumnLayout("VARIABLE")
    End Sub

    Private Sub HelpMenuItem_Click(sender As Object, e As EventArgs) Handles HelpMenuItem.Click
        LinkTracerUtil.OpenHelpFile()
    End Sub

    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            LinkTracerUtil.OpenHelpFile()
        End If
    End Sub

    Private Sub ColorKeyMenuItem_Click(sender As Object, e As EventArgs) Handles ColorKeyMenuItem.Click
        frmNodeColorKey.ShowDialog()
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' Bound directly to WorkbookTable, so rows added or removed there show in the grid.
        ResultsGrid.DataSource = TracerState.WorkbookTable
        SetColumnLayout("VARIABLE")
        ShowWorkbookCount()
        LicenseInfoBox.Text = TracerState.LicenseChecker.GetUsername & Environment.NewLine _
            & "Serial Number: " & TracerState.LicenseChecker.GetSerialNumber
        TrialPictureBox.Visible = TracerState.LicenseChecker.IsTrial
        TrialAlertLabel.Visible = TracerState.LicenseChecker.IsTrial
        ' Enabled only while a run is active, through EnableRunControls.
        CancelButton.Enabled = False
        ' The tree starts with every traced workbook shown; Toggle No Links hides those without links.
        ShowNoLinks = True
    End Sub

    ''' <summary>
    ''' While a run goes it is cancelled and Excel quit before the window closes.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        If IsProcessing Then
            ' CancelAsync only sets CancellationPending. The worker sees it after its current
            ' workbook, and closing goes on without waiting.
            TraceWorker.CancelAsync()
            ' ExcelApp is set whenever IsProcessing is True, because both are set together in
            ' StartButton_Click.
            ExcelApp.Quit()
        End If
    End Sub

    Private Sub AddFilesButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The same workbook types that AddWorkbooksFromPath takes with this Excel.
        If TracerState.IsExcel12Found Then
            FileDialog.Filter = "Excel Workbooks|*.xls;*.xlt;*.xlsx;*.xlsm;*.xltx;*.xltm"
        Else
            FileDialog.Filter = "Excel Workbooks|*.xls;*.xlt"
        End If
        If FileDialog.ShowDialog() = DialogResult.OK Then
            LinkTracerUtil.AddWorkbooksFromPath(FileDialog.FileName)
            ShowWorkbookCount()
        End If
    End Sub

    Private Sub AddFolderButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        If FolderDialog.ShowDialog() = DialogResult.OK Then
            LinkTracerUtil.AddWorkbooksFromPath(FolderDialog.SelectedPath)
            ShowWorkbookCount()
        End If
    End Sub

    Private Sub ShowWorkbookCount()
        WorkbookCountBox.Text = TracerState.WorkbookTable.Rows.Count.ToString()
    End Sub

    ''' <summary>
    ''' Removes the selected rows, or all rows, from WorkbookTable and ListedWorkbooks, so that they can
    ''' be added again.
    ''' </summary>
    Friend Sub RemoveWorkbooks(ByVal RemoveAll As Boolean)
        ' Rows are collected first so that removing them does not change the collection being
        ' enumerated.
        Dim rows As New List(Of DataRow)

        If RemoveAll Then
            rows.AddRange(TracerState.WorkbookTable.Select())
        Else
            For Each gridRow As DataGridViewRow In ResultsGrid.SelectedRows
                ' The grid is bound to a DataTable, so each bound item is a DataRowView.
                rows.Add(CType(gridRow.DataBoundItem, DataRowView).Row)
            Next
        End If

        For Each dr As DataRow In rows
            ' Dropping the path from ListedWorkbooks lets it be added again later.
            TracerState.ListedWorkbooks.Remove(CStr(dr("Workbook")))
            TracerState.WorkbookTable.Rows.Remove(dr)
        Next
        ShowWorkbookCount()
    End Sub

    ''' <summary>
    ''' "VARIABLE" lets the columns fill the grid; any other layout fits them to their contents.
    ''' </summary>
    Friend Sub SetColumnLayout(ByVal Layout As String)
        If Layout = "VARIABLE" Then
            ResultsGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ResultsGrid.PerformLayout()
        Else
            ' Columns are sized to their cells once and then left as set, so the user can resize
            ' them.
            ResultsGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            ResultsGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End If
    End Sub

    Private Sub AutofitColumnsButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        SetColumnLayout("AUTOFIT")
    End Sub

    ''' <summary>
    ''' Starts a run: Excel is made with macros forced off, and the processes it started are
    ''' recorded so that a hung one can be ended later.
    ''' </summary>
    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Excel processes that exist before CreateObject are noted, so only new ones are saved.
        ' For example, if IDs {100, 200} exist before and {100, 200, 300} after, only 300 is
        ' saved.
        Dim knownIds As New List(Of Integer)

        For Each running As Process In Process.GetProcessesByName(TracerState.ExcelProcessName)
            knownIds.Add(running.Id)
        Next

        ' The table is created again for each run before tracing fills it.
        LinkTracerUtil.CreateTreeViewLinksTable()
        ExcelApp = CreateObject("Excel.Application")

        AutomationHelper = New clsLibraryEFT.AutomationControl
        AutomationHelper.ControlDBPathAndFile = TracerState.WorkspacePath
        AutomationHelper.ControlDBTable = TracerState.ProcessIdTableName
        AutomationHelper.ProcessName = TracerState.ExcelProcessName
        For Each running As Process In Process.GetProcessesByName(TracerState.ExcelProcessName)
            If Not knownIds.Contains(running.Id) Then AutomationHelper.SaveProcessID(running.Id)
        Next

        MacroSecurity = ExcelApp.AutomationSecurity
        ExcelApp.AutomationSecurity = Microsoft.Office.Core.MsoAutomationSecurity.msoAutomationSecurityForceDisable
        ' Keeps Excel prompts from stopping the unattended trace.
        ExcelApp.DisplayAlerts = False

        IsProcessing = True
        StartTime = DateTime.Now
        ' Controls that change WorkbookTable are turned off while the worker enumerates its rows.
        EnableRunControls(False)
        TraceWorker.RunWorkerAsync()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        TraceWorker.CancelAsync()
    End Sub

    Private Sub EnableRunControls(ByVal Enabled As Boolean)
        StartButton.Enabled = Enabled
        AddFilesButton.Enabled = Enabled
        AddFolderButton.Enabled = Enabled
        RemoveSelectedButton.Enabled = Enabled
        RemoveAllButton.Enabled = Enabled
        ' Cancel is always in the opposite state to the other run controls.
        CancelButton.Enabled = Not Enabled
    End Sub

    Private Sub TraceWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        ' Runs on the UI thread, so the controls can be set here.
        ProgressIndicator.Value = e.ProgressPercentage
        CurrentWorkbookBox.Text = CurrentPath
        WorkbooksProcessedBox.Text = TracerState.CheckedCount.ToString()
    End Sub

    ''' <summary>
    ''' Ends a run: Excel is restored, quit and released, hung Excel processes are ended, the
    ''' results are saved to the Link Tracer database and shown as a tree.
    ''' </summary>
    Private Sub TraceWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' The saved macro setting is put back before Quit.
        ExcelApp.AutomationSecurity = MacroSecurity
        ExcelApp.Quit()
        ' Releases the COM reference so the Excel process can exit.
        LinkTracerUtil.ReleaseComObject(ExcelApp)
        ExcelApp = Nothing

        ' The setting is stored as text and compared with the string "True".
        If My.Settings.cfgKillHungProcesses = "True" Then
            AutomationHelper.KillSavedProcessIDs()
            If Not AutomationHelper.Success Then
                ShowRunError(AutomationHelper.LastErrorText)
            End If
        End If

        ' e.Error holds any exception thrown in DoWork. The run still goes on to save and display.
        If e.Error IsNot Nothing Then
            ShowRunError(e.Error.Message)
        End If

        ' Control tables are cleared before new rows go in. On an exception IsResultSaved is left
        ' unchanged, but the tree is still built from the in-memory table.
        Try
            LinkTracerUtil.ClearControlTables()
            LinkTracerUtil.InsertTreeViewLinks()
            LinkTracerUtil.SaveLinkSummary()
            TracerState.IsResultSaved = True
        Catch ex As Exception
            ShowRunError(ex.Message)
        End Try

        ShowLinkTree()
        MainTabs.SelectedTab = TreeTab
        ' hh is the hours part of the TimeSpan, so a run of 1 day and 2 hours shows as "02:...".
        StatusLabel.Text = "Run completed in " & DateTime.Now.Subtract(StartTime).ToString("hh\:mm\:ss") & "."
        ' Cleared only after Excel is released and results are saved, so closing the form during
        ' this work does not call Quit again.
        IsProcessing = False
        EnableRunControls(True)
    End Sub

    Private Sub ShowRunError(ByVal Message As String)
        Dim util As New clsLibraryEFT.Utilities
        util.SystemMessage(Message, clsLibraryEFT.Utilities.MsgTitle.Error, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, False, "")
    End Sub

    Private Sub ShowLinkTree()
        Dim root As New TreeNode("Workbooks")

        ReportTree.Nodes.Clear()
        ' The table is Nothing before the first run, so the tree is only cleared.
        If TracerState.TreeViewLinksTable Is Nothing Then Exit Sub
        ' Children are added to the root before the root joins the TreeView.
        AddTreeNodes(0, root, True, Not ShowNoLinks)
        ReportTree.Nodes.Add(root)
        root.Expand()
    End Sub

    Private Sub ToggleNoLinksMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Rebuilds the tree from the stored table without another run.
        ShowNoLinks = Not ShowNoLinks
        ShowLinkTree()
    End Sub

    Private Sub CollapseTreeMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ReportTree.CollapseAll()
    End Sub

    Private Sub ExpandTreeMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ReportTree.ExpandAll()
    End Sub

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Me.Load, AddressOf frmMain_Load
        AddHandler Me.FormClosing, AddressOf frmMain_FormClosing
        AddHandler AddFilesButton.Click, AddressOf AddFilesButton_Click
        AddHandler CancelButton.Click, AddressOf CancelButton_Click
        AddHandler AddFolderButton.Click, AddressOf AddFolderButton_Click
        AddHandler StartButton.Click, AddressOf StartButton_Click
        AddHandler CollapseTreeMenuItem.Click, AddressOf CollapseTreeMenuItem_Click
        AddHandler ToggleNoLinksMenuItem.Click, AddressOf ToggleNoLinksMenuItem_Click
        AddHandler TraceWorker.RunWorkerCompleted, AddressOf TraceWorker_RunWorkerCompleted
        AddHandler TraceWorker.ProgressChanged, AddressOf TraceWorker_ProgressChanged
        AddHandler AutofitColumnsButton.Click, AddressOf AutofitColumnsButton_Click
        AddHandler ExpandTreeMenuItem.Click, AddressOf ExpandTreeMenuItem_Click
    End Sub
End Class
