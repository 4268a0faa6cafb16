Imports System.Collections.Concurrent
Imports System.IO.Compression
Imports System.Linq
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports DeployLX.Licensing.v3
Imports Mono.Data.Sqlite

Friend Module TestSupport

    ''' <summary>
    ''' Sets up what Startup.Main sets up after the licence check, which its stand-in always refuses.
    ''' </summary>
    Sub SetUpBehindLicence(Optional ByVal trial As Boolean = False)
        Startup.AppDirectory = Path.GetDirectoryName(GetType(Startup).Assembly.Location)
        TracerState.LicenseChecker = New DeployLXLicenseCheck With {
            .License = New SecureLicense With {.IsTrial = trial, .IsUnlocked = True},
            .Username = "Test Holder", .SerialNumber = "SN-0042"}
        TracerState.IsExcel11Found = LinkTracerUtil.IsExcel11Installed()
        TracerState.IsExcel12Found = LinkTracerUtil.IsExcel12Installed()
        TracerState.DatabasePath = Path.Combine(Startup.AppDirectory, "LinkTracer.mde")
        TracerState.WorkspacePath = Path.Combine(Startup.AppDirectory, "Workspace.mde")
        TracerState.IsResultSaved = False
        TracerState.ListedWorkbooks.Clear()
        TracerState.SelectedWorkbooks.Clear()
        LinkTracerUtil.CreateWorkbookTable()
    End Sub

    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "wlt-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Writes a workbook package whose external links have the given targets.
    ''' </summary>
    Function MakeWorkbook(ByVal folder As String, ByVal name As String, ParamArray links As String()) As String
        Dim fileName As String = Path.Combine(folder, name)
        Using package As New ZipArchive(File.Create(fileName), ZipArchiveMode.Create)
            WriteEntry(package, "xl/workbook.xml", "<workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""/>")
            For i As Integer = 0 To links.Length - 1
                WriteEntry(package, "xl/externalLinks/_rels/externalLink" & (i + 1) & ".xml.rels",
                    "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
                    "<Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/externalLinkPath"" Target=""" & links(i) & """ TargetMode=""External""/></Relationships>")
            Next
        End Using
        Return fileName
    End Function

    Private Sub WriteEntry(ByVal package As ZipArchive, ByVal name As String, ByVal text As String)
        Using writer As New StreamWriter(package.CreateEntry(name).Open())
            writer.Write(text)
        End Using
    End Sub

    ''' <summary>
    ''' A password-protected workbook: a compound file holding an EncryptedPackage stream.
    ''' </summary>
    Function MakeEncryptedWorkbook(ByVal folder As String, ByVal name As String) As String
        Dim fileName As String = Path.Combine(folder, name)
        Dim content As New List(Of Byte)({&HD0, &HCF, &H11, &HE0, &HA1, &HB1, &H1A, &HE1})
        content.AddRange(Text.Encoding.Unicode.GetBytes("EncryptedPackage"))
        File.WriteAllBytes(fileName, content.ToArray())
        Return fileName
    End Function

    Private ReadOnly UiBodies As New BlockingCollection(Of Action)
    Private UiThread As Thread

    ''' <summary>
    ''' Runs a test body on one STA thread with a Windows Forms synchronization context, as the
    ''' program's main thread is (Mono posts every such context's work to the first thread that made
    ''' one), and closes the windows it left open. A body that blocks, as on a modal dialog, fails
    ''' after a minute.
    ''' </summary>
    Sub OnUiThread(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim()

        If UiThread Is Nothing Then
            UiThread = New Thread(Sub()
                                      SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                      For Each queued As Action In UiBodies.GetConsumingEnumerable()
                                          queued()
                                      Next
                                  End Sub)
            UiThread.IsBackground = True
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.Start()
        End If
        UiBodies.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             For Each window As Form In Application.OpenForms.Cast(Of Form).ToList()
                                 window.Dispose()
                             Next
                             done.Set()
                         End Try
                     End Sub)
        If Not done.Wait(TimeSpan.FromSeconds(60)) Then Throw New TimeoutException("The test blocked, as on a modal dialog.")
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Pumps the window's messages until the condition holds.
    ''' </summary>
    Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As DateTime = DateTime.Now.AddSeconds(30)
        While Not condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("The condition never held.")
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Opens the main window, as Startup does, on the listed workbooks.
    ''' </summary>
    Function OpenMainWindow(ParamArray workbooks As String()) As frmMain
        Dim form As New frmMain
        form.Show()
        For Each workbook As String In workbooks
            LinkTracerUtil.AddWorkbooksFromPath(workbook, True)
        Next
        Return form
    End Function

    ''' <summary>
    ''' Clicks Start and waits for the end of the run.
    ''' </summary>
    Sub RunTrace(ByVal form As frmMain)
        form.MainTabs.SelectedTab = form.ReportsTab
        form.StartButton.PerformClick()
        WaitFor(Function() Not form.IsProcessing)
    End Sub

    Function StatusOf(ByVal displayName As String) As String
        Return CStr(TracerState.TreeViewLinksTable.Select("DisplayName = '" & LinkTracerUtil.EscapeQuotes(displayName) & "'")(0)("Status"))
    End Function

    Function Query(ByVal database As String, ByVal sql As String, ParamArray values As Object()) As DataTable
        Using connection As New SqliteConnection("Data Source=" & database)
            connection.Open()
            Using command As New SqliteCommand(sql, connection)
                For Each value As Object In values
                    command.Parameters.Add(New SqliteParameter() With {.Value = value})
                Next
                Dim table As New DataTable
                table.Load(command.ExecuteReader())
                Return table
            End Using
        End Using
    End Function

End Module
