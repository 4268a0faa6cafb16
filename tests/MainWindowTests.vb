Imports System.Linq
Imports Microsoft.Office.Core

Public Class MainWindowTests

    <Fact>
    Public Sub J7_StartTracesEachListedWorkbookThroughExcel()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                Dim folder As String = NewFolder()
                Dim first As String = MakeWorkbook(folder, "first.xlsx", "second.xlsx", "outside.xlsx")
                Dim second As String = MakeWorkbook(folder, "second.xlsx")
                MakeWorkbook(folder, "outside.xlsx")
                ' CheckedCount is not reset here, so the test compares against the value before
                ' the run: two listed workbooks add 2, and outside.xlsx, which is only a link,
                ' adds none.
                Dim processedBefore As Integer = TracerState.CheckedCount
                Dim form As frmMain = OpenMainWindow(first, second)

                ' Every run in these tests selects the reports tab before clicking Start.
                form.MainTabs.SelectedTab = form.ReportsTab
                form.StartButton.PerformClick()
                Dim excel As Microsoft.Office.Interop.Excel.Application = form.ExcelApp
                ' This is read straight after the click, before the wait, so it shows the setting
                ' during the run.
                Assert.Equal(MsoAutomationSecurity.msoAutomationSecurityForceDisable, excel.AutomationSecurity)
                WaitFor(Function() Not form.IsProcessing)

                Assert.Equal("<OK>", StatusOf(first))
                ' second.xlsx is on the list, so it gets no <NOT IN LIST> tag, unlike
                ' outside.xlsx.
                Assert.Equal("<OK><NO LINKS>", StatusOf(Path.Combine(folder, "second.xlsx")))
                Assert.Equal("<OK><NO LINKS><NOT IN LIST>", StatusOf(Path.Combine(folder, "outside.xlsx")))
                Assert.Equal(100, form.ProgressIndicator.Value)
                Assert.Equal(processedBefore + 2, TracerState.CheckedCount)
                Assert.Equal(TracerState.CheckedCount.ToString(), form.WorkbooksProcessedBox.Text)
                ' The box still shows the last workbook traced, which is second.
                Assert.Equal(second, form.CurrentWorkbookBox.Text)
                Assert.Null(form.ExcelApp)
                ' After the run, automation security is back to Low on the same instance.
                Assert.Equal(MsoAutomationSecurity.msoAutomationSecurityLow, excel.AutomationSecurity)
                Assert.True(form.StartButton.Enabled)
                ' The elapsed time is expected as two-digit hours, minutes and seconds.
                Assert.Matches("^Run completed in \d\d:\d\d:\d\d\.$", form.StatusLabel.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub J7_CancelStopsTheRunAfterTheCurrentWorkbook()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                Dim folder As String = NewFolder()
                Dim workbooks As New List(Of String)
                ' Thirty workbooks leave room for Cancel to land while the run is still going.
                For i As Integer = 1 To 30
                    workbooks.Add(MakeWorkbook(folder, "book" & i & ".xlsx"))
                Next
                Dim form As frmMain = OpenMainWindow(workbooks.ToArray())

                form.MainTabs.SelectedTab = form.ReportsTab
                form.StartButton.PerformClick()
                form.CancelButton.PerformClick()
                WaitFor(Function() Not form.IsProcessing)

                Dim traced As Integer = TracerState.TreeViewLinksTable.Select("ParentID = 0").Length
                ' ParentID 0 rows count the traced top workbooks: at least the one under way is
                ' finished, and never all 30.
                Assert.InRange(traced, 1, 29)
                Assert.True(form.ProgressIndicator.Value < 100, "a cancelled run never reports 100")
            End Sub)
    End Sub

    <Fact>
    Public Sub J2_LoadShowsTheLicenceAndTheTrialMarksOnlyForATrial()
        OnUiThread(
            Sub()
                SetUpBehindLicence(trial:=False)
                Dim form As frmMain = OpenMainWindow()
                Assert.Contains("Test Holder", form.LicenseInfoBox.Text)
                Assert.Contains("SN-0042", form.LicenseInfoBox.Text)
                Assert.False(form.TrialPictureBox.Visible)
                Assert.False(form.TrialAlertLabel.Visible)
                ' The first window is closed before a second is opened with the trial licence.
                form.Close()

                SetUpBehindLicence(trial:=True)
                form = OpenMainWindow()
                Assert.True(form.TrialPictureBox.Visible)
                Assert.True(form.TrialAlertLabel.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub J3_AddingAWorkbookListsItOnce()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                Dim workbook As String = MakeWorkbook(NewFolder(), "single.xlsx")
                Dim form As frmMain = OpenMainWindow(workbook)
                ' The workbook is already listed by OpenMainWindow, so adding it again must leave
                ' one row in both the table and the grid.
                LinkTracerUtil.AddWorkbooksFromPath(workbook, True)

                Assert.Equal(1, TracerState.WorkbookTable.Rows.Count)
                Assert.Equal(workbook, TracerState.WorkbookTable.Rows(0)("Workbook"))
                Assert.Equal(1, form.ResultsGrid.Rows.Count)
                Assert.Equal(workbook, form.ResultsGrid.Rows(0).Cells(0).Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub J4_AddingAFolderTakesItsWorkbooksAndThoseOfItsSubFolders()
        SetUpBehindLicence()
        ' The default setup has Excel 12 found, so the newer package types are taken as well.
        Assert.True(TracerState.IsExcel12Found, "Excel 12 is recorded in the registry that the README names")
        Dim folder As String = NewFolder()
        Dim older As String = MakeWorkbook(folder, "older.xls")
        Dim newer As String = MakeWorkbook(folder, "newer.xlsm")
        ' Ends in .txt, so it must not be taken even though its name holds ".xlsb".
        File.WriteAllText(Path.Combine(folder, "notes.xlsb.txt"), "")
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        Dim nested As String = MakeWorkbook(Path.Combine(folder, "sub"), "nested.xltx")

        ' With the third argument left out, sub/nested.xltx is expected as well, unlike with False
        ' in the other test file.
        LinkTracerUtil.AddWorkbooksFromPath(folder, True)

        ' Ordinal order: "newer" < "older" < "sub", since 'n' < 'o' < 's'.
        Assert.Equal({newer, older, nested}, TracerState.ListedWorkbooks.OrderBy(Function(name) name, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub J5_RemovedWorkbooksLeaveTheListAndCanBeAddedAgain()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                Dim folder As String = NewFolder()
                Dim first As String = MakeWorkbook(folder, "first.xlsx")
                Dim second As String = MakeWorkbook(folder, "second.xlsx")
                Dim form As frmMain = OpenMainWindow(first, second)

                form.ResultsGrid.ClearSelection()
                ' Only the first row is selected, so Remove Selected should leave just
                ' second.xlsx, and the count box reads "1".
                form.ResultsGrid.Rows(0).Selected = True
                form.RemoveSelectedButton.PerformClick()
                Assert.Equal({second}, TracerState.ListedWorkbooks)
                Assert.Equal(1, TracerState.WorkbookTable.Rows.Count)
                Assert.Equal("1", form.WorkbookCountBox.Text)

                form.RemoveAllButton.PerformClick()
                Assert.Empty(TracerState.ListedWorkbooks)
                Assert.Equal("0", form.WorkbookCountBox.Text)

                ' After Remove All the table is empty, so adding first.xlsx again gives exactly
                ' one row.
                LinkTracerUtil.AddWorkbooksFromPath(first, True)
                Assert.Equal(1, TracerState.WorkbookTable.Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub J6_ColumnsFillTheGridOrFitTheirContents()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                Dim form As frmMain = OpenMainWindow(MakeWorkbook(NewFolder(), "a.xlsx"))
                Dim column As DataGridViewColumn = form.ResultsGrid.Columns(0)

                ' Autofit turns off auto sizing: the column is at least as wide as its text, yet
                ' narrower by at least 100 than the client area, so it no longer fills the grid.
                form.AutofitColumnsButton.PerformClick()
                Assert.Equal(DataGridViewAutoSizeColumnsMode.None, form.ResultsGrid.AutoSizeColumnsMode)
                Assert.InRange(column.Width, TextRenderer.MeasureText(CStr(form.ResultsGrid.Rows(0).Cells(0).Value), form.ResultsGrid.Font).Width, form.ResultsGrid.ClientSize.Width - 100)

                ' Default columns go back to Fill, so the column takes all but the row headers and
                ' a margin of 4.
                form.DefaultColumnsButton.PerformClick()
                Assert.Equal(DataGridViewAutoSizeColumnsMode.Fill, form.ResultsGrid.AutoSizeColumnsMode)
                Assert.True(column.Width >= form.ResultsGrid.ClientSize.Width - form.ResultsGrid.RowHeadersWidth - 4, "the column does not fill the grid: " & column.Width)
            End Sub)
    End Sub

    <Fact>
    Public Sub J8_TheRunEndsWithAColouredLinkTree()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                Dim folder As String = NewFolder()
                Dim parent As String = MakeWorkbook(folder, "parent.xlsx", "child.xlsx", "gone.xlsx", "leaf.xlsx")
                Dim child As String = MakeWorkbook(folder, "child.xlsx")
                MakeWorkbook(folder, "leaf.xlsx")
                Dim form As frmMain = OpenMainWindow(parent, child)

                RunTrace(form)

                ' The run finishes by switching to the tree tab.
                Assert.Same(form.TreeTab, form.MainTabs.SelectedTab)
                Dim top As TreeNodeCollection = form.ReportTree.Nodes(0).Nodes
                Assert.Equal(2, top.Count)
                ' The expected order puts child.xlsx before parent.xlsx, even though parent is
                ' listed first. A workbook with no links gets InfoColor and one traced fine gets
                ' OkColor.
                Assert.Equal(child & " <OK><NO LINKS>", top(0).Text)
                Assert.Equal(TracerState.InfoColor, top(0).ForeColor)
                Assert.Equal(parent & " <OK>", top(1).Text)
                Assert.Equal(TracerState.OkColor, top(1).ForeColor)
                ' The links of parent.xlsx are named by file name only; gone.xlsx was never made,
                ' so it is missing and not listed, and it is drawn in ErrorColor.
                Assert.Equal({"child.xlsx <OK><NO LINKS>", "gone.xlsx <MISSING FROM PATH><NOT IN LIST>", "leaf.xlsx <OK><NO LINKS><NOT IN LIST>"}, top(1).Nodes.Cast(Of TreeNode).Select(Function(node) node.Text))
                Assert.Equal(TracerState.ErrorColor, top(1).Nodes(1).ForeColor)
                Assert.Equal(TracerState.InfoColor, top(1).Nodes(2).ForeColor)

                ' Collapse folds the root node, and Expand reaches down to the second top node.
                form.CollapseTreeMenuItem.PerformClick()
                Assert.False(form.ReportTree.Nodes(0).IsExpanded)
                form.ExpandTreeMenuItem.PerformClick()
                Assert.True(form.ReportTree.Nodes(0).Nodes(1).IsExpanded)

                ' The first click hides top nodes marked <NO LINKS>, leaving only parent.xlsx, and
                ' the second click brings child.xlsx back.
                form.ToggleNoLinksMenuItem.PerformClick()
                Assert.Equal({parent & " <OK>"}, form.ReportTree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(node) node.Text))
                form.ToggleNoLinksMenuItem.PerformClick()
                Assert.Equal(2, form.ReportTree.Nodes(0).Nodes.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub J11_ColourKeyShowsTheTreeColours()
        OnUiThread(
            Sub()
                ' The colour key panels must match the colours the tree uses.
                Dim key As New frmNodeColorKey
                key.Show()
                Assert.Equal(TracerState.OkColor, key.PnlColorOK.BackColor)
                Assert.Equal(TracerState.InfoColor, key.pnlColorOKNotes.BackColor)
                Assert.Equal(TracerState.ErrorColor, key.pnlColorWarning.BackColor)
                Assert.Contains("NO LINKS", key.LblColorOKNotes.Text)
                Assert.Contains("NO ACCESS", key.LblColorWarning.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub J13_QuitClosesTheWindowAndCancelsARunningTrace()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                Dim form As frmMain = OpenMainWindow()
                ' Quit with no run going disposes the window.
                form.QuitMenuItem.PerformClick()
                Assert.True(form.IsDisposed)

                form = OpenMainWindow(MakeWorkbook(NewFolder(), "running.xlsx"))
                form.MainTabs.SelectedTab = form.ReportsTab
                form.StartButton.PerformClick()
                ' Closing during a run asks the worker to cancel and disposes the form.
                form.Close()
                Assert.True(form.TraceWorker.CancellationPending)
                Assert.True(form.IsDisposed)
                ' The wait lets the worker stop before the next test begins.
                WaitFor(Function() Not form.TraceWorker.IsBusy)
            End Sub)
    End Sub

End Class
