Imports System.Linq

Public Class ResultsTests

    <Fact>
    Public Sub J9_TheRunIsSavedToTheLinkTracerDatabase()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                ' This earlier row lets the count of 5 at the summary check show that the run
                ' replaces old summary rows instead of adding to them.
                Query(TracerState.DatabasePath, "INSERT INTO tblSummaryStatus (WorkbookName) VALUES(?)", "an earlier run")
                Dim folder As String = NewFolder()
                ' The parent links to two workbooks made below, to gone.xlsx, which is never
                ' created, and to locked.xlsx, which is encrypted.
                Dim parent As String = MakeWorkbook(folder, "parent.xlsx", "child.xlsx", "gone.xlsx", "leaf.xlsx", "locked.xlsx")
                Dim child As String = MakeWorkbook(folder, "child.xlsx")
                Dim leaf As String = MakeWorkbook(folder, "leaf.xlsx")
                MakeEncryptedWorkbook(folder, "locked.xlsx")
                ' Only parent and child are listed; leaf, gone and locked are reached only through
                ' the parent's links.
                Dim form As frmMain = OpenMainWindow(parent, child)

                RunTrace(form)

                Assert.True(TracerState.IsResultSaved)
                Dim links As DataTable = Query(TracerState.DatabasePath, "SELECT RecordID, ParentID, DisplayName, Status FROM tblTreeViewLinks ORDER BY RecordID")
                ' Every row of the in-memory tree table must reach the database.
                Assert.Equal(TracerState.TreeViewLinksTable.Rows.Count, links.Rows.Count)
                ' The second record by RecordID is the child, which has no links of its own.
                Assert.Equal({child, "<OK><NO LINKS>"}, {links.Rows(1)("DisplayName"), links.Rows(1)("Status")})
                Dim summary As DataTable = Query(TracerState.DatabasePath, "SELECT * FROM tblSummaryStatus")
                Assert.Equal(5, summary.Rows.Count)
                ' InList, LinksToOthers, OthersLinkToIt, NoAccess, Missing
                Assert.Equal({True, True, False, False, False}, Flags(summary, parent))
                ' The child is listed and is linked by the parent. The leaf is reached only by
                ' link. The gone workbook is flagged Missing, and the locked one NoAccess.
                Assert.Equal({True, False, True, False, False}, Flags(summary, child))
                Assert.Equal({False, False, True, False, False}, Flags(summary, leaf))
                Assert.Equal({False, False, True, False, True}, Flags(summary, Path.Combine(folder, "gone.xlsx")))
                Assert.Equal({False, False, True, True, False}, Flags(summary, Path.Combine(folder, "locked.xlsx")))
            End Sub)
    End Sub

    Private Function Flags(ByVal summary As DataTable, ByVal workbook As String) As Boolean()
        ' The workbook path is put into the filter unescaped and the first match is taken, so a
        ' name with no row throws on the index.
        Dim row As DataRow = summary.Select("WorkbookName = '" & workbook & "'")(0)
        ' The column order must match the order of the expected arrays in the test.
        Return {"InList", "LinksToOthers", "OthersLinkToIt", "NoAccess", "Missing"}.Select(Function(column) CBool(row(column))).ToArray()
    End Function

    <Fact>
    Public Sub ClearControlTables_FailsWithoutTheDatabase()
        SetUpBehindLicence()
        ' A fresh, empty folder, so the control database cannot exist there.
        TracerState.DatabasePath = Path.Combine(NewFolder(), "LinkTracer.mde")
        Dim failure As Exception = Assert.Throws(Of Exception)(Sub() LinkTracerUtil.ClearControlTables())
        Assert.Equal("Missing control database: '" & TracerState.DatabasePath & "'!", failure.Message)
    End Sub

    <Fact>
    Public Sub J10_LinkReportsOpensTheSavedRunInTheAccessRuntime()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                ' Reports need a saved run, so a one-workbook trace runs first.
                Dim form As frmMain = OpenMainWindow(MakeWorkbook(NewFolder(), "report.xlsx"))
                RunTrace(form)

                ' A missing runtime or one that fails would stop here on a message.
                form.LinkReportsMenuItem.PerformClick()
            End Sub)
    End Sub

    <Fact>
    Public Sub J14_AHungExcelSavedInTheWorkspaceIsEndedAtTheEndOfARun()
        OnUiThread(
            Sub()
                SetUpBehindLicence()
                Dim hungExcel As String = Path.Combine(NewFolder(), "excel")
                ' A copy of sleep named excel stands for a hung Excel that lives for 120 seconds.
                File.Copy("/bin/sleep", hungExcel)
                Dim hung As Process = Process.Start(hungExcel, "120")
                Query(TracerState.WorkspacePath, "INSERT INTO tblProcessIDs (ProcessID) VALUES(?)", hung.Id)
                Dim form As frmMain = OpenMainWindow(MakeWorkbook(NewFolder(), "any.xlsx"))

                RunTrace(form)

                ' The 10-second wait is far below the sleep's 120 seconds, so this only passes if
                ' the run ends the process.
                Assert.True(hung.WaitForExit(10000), "the saved Excel process is ended")
                Assert.Equal(0, Query(TracerState.WorkspacePath, "SELECT * FROM tblProcessIDs").Rows.Count)
            End Sub)
    End Sub

End Class
