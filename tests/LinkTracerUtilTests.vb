Imports System.Linq
Imports Microsoft.Office.Interop

Public Class LinkTracerUtilTests

    <Fact>
    Public Sub TraceWorkbookLinks_GivesEachStatus()
        SetUpBehindLicence()
        Dim folder As String = NewFolder()
        Dim other As String = Path.Combine(folder, "other")
        Directory.CreateDirectory(other)
        Dim top As String = MakeWorkbook(folder, "top.xlsx", "back.xlsx", "locked.xlsx", "gone.xlsx", "other/outside.xlsx", "other/broken.xlsx")
        MakeWorkbook(folder, "back.xlsx", "top.xlsx")
        MakeEncryptedWorkbook(folder, "locked.xlsx")
        Dim gone As String = MakeWorkbook(folder, "gone.xlsx")
        MakeWorkbook(other, "outside.xlsx")
        Dim broken As String = Path.Combine(other, "broken.xlsx")
        File.WriteAllText(broken, "not a workbook")
        Dim lockedTop As String = MakeEncryptedWorkbook(other, "lockedtop.xlsx")
        ' Listing happens before gone.xlsx is deleted, so it is on the list but absent from disk.
        ' With False as the third argument the "other" sub folder is not searched (see the second
        ' test), so outside.xlsx, broken.xlsx and lockedtop.xlsx stay off the list.
        LinkTracerUtil.AddWorkbooksFromPath(folder, True, False)
        File.Delete(gone)
        LinkTracerUtil.CreateTreeViewLinksTable()
        Dim excel As New Excel.Application

        For Each workbook As String In {top, lockedTop, broken}
            ' Each top-level trace starts with an empty visited set.
            TracerState.VisitedLinks.Clear()
            ' The 0 is the parent id of a top-level row; the asserts select ParentID = 0 for these
            ' rows.
            LinkTracerUtil.TraceWorkbookLinks(workbook, 0, excel)
        Next

        Assert.Equal("<OK>", StatusOf(top))
        Assert.Equal("<OK>", StatusOf(Path.Combine(folder, "back.xlsx")))
        ' Worked ids: top.xlsx is row 1 and its first link back.xlsx is row 2, so back's link back
        ' to top.xlsx has ParentID 2. Columns from the fourth on hold just the display name and
        ' the status.
        Assert.Equal("top.xlsx <CIRCULAR LINK>", String.Join(" ", TracerState.TreeViewLinksTable.Select("ParentID = 2")(0).ItemArray.Skip(3)))
        Assert.Equal("<NO ACCESS PWD>", StatusOf(Path.Combine(folder, "locked.xlsx")))
        Assert.Equal("<MISSING FROM PATH>", StatusOf(gone))
        Assert.Equal("<OK><NO LINKS><NOT IN LIST>", StatusOf(Path.Combine(other, "outside.xlsx")))
        Assert.Equal("<NO ACCESS><NOT IN LIST>", TracerState.TreeViewLinksTable.Select("ParentID = 1 AND DisplayName LIKE '*broken.xlsx'")(0)("Status"))
        Assert.Equal("<NO ACCESS PWD>", StatusOf(lockedTop))
        Assert.Equal("<NO ACCESS>", TracerState.TreeViewLinksTable.Select("ParentID = 0 AND DisplayName LIKE '*broken.xlsx'")(0)("Status"))
    End Sub

    <Fact>
    Public Sub AddWorkbooksFromPath_TakesOnlyOlderTypesWithoutExcel12AndSubFoldersOnlyWhenAsked()
        SetUpBehindLicence()
        ' Without Excel 12 only .xls and .xlt are expected, so newer.xlsx is passed over, and the
        ' third argument False keeps sub/nested.xls out.
        TracerState.IsExcel12Found = False
        Dim folder As String = NewFolder()
        Dim book As String = MakeWorkbook(folder, "book.xls")
        Dim template As String = MakeWorkbook(folder, "template.xlt")
        MakeWorkbook(folder, "newer.xlsx")
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        MakeWorkbook(Path.Combine(folder, "sub"), "nested.xls")

        LinkTracerUtil.AddWorkbooksFromPath(folder, True, False)

        ' Ordinal order puts "book.xls" before "template.xlt".
        Assert.Equal({book, template}, TracerState.ListedWorkbooks.OrderBy(Function(name) name, StringComparer.Ordinal))
    End Sub

End Class
