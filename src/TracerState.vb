' Holds the program's shared constants and global state in one module, so every part of the
' program reads and writes the same fields. Nothing here runs any logic: the values stay at their
' defaults until other code sets them, and they persist for the life of the process.
Imports DeployLX.Licensing.v3

Module TracerState

    Friend Const IsEnabled = True
    Friend Const PrimaryErrorCode = 1004
    Friend Const SecondaryErrorCode = 3022

    ' 09/06/12
    Friend Const StatusOk = "<OK>"
    ''' <summary>
    ''' Status values are plain bracketed strings, so they can only be told apart by exact text; the
    ''' two circular-link markers differ only by the trailing digit.
    ''' </summary>
    Friend Const StatusNoAccess = "<NO ACCESS>"
    Friend Const StatusMissingFromPath = "<MISSING FROM PATH>"
    Friend Const StatusNotInList = "<NOT IN LIST>"
    Friend Const StatusCircularLink = "<CIRCULAR LINK>"   '07/01/15
    Friend Const StatusCircularLink2 = "<CIRCULAR LINK2>"
    Friend Const StatusNoLinks = "<NO LINKS>"
    Friend Const StatusNoAccessPassword = "<NO ACCESS PWD>"

    '07/27/15
    Friend Const SupportEmail = "support@linktools.example"
    Friend Const SupportPhone = "555-010-0199"

    ''' <summary>
    ''' These are bare file names with no directory part, so they resolve only once joined to a
    ''' location.
    ''' </summary>
    Friend Const RuntimeLocationFileName = "EFTAccessRuntimeLocation.txt"

    '04/15/14
    Friend Const LinkTracerDatabaseFile = "LinkTracer.mde"
    Friend Const WorkspaceDatabaseFile = "Workspace.mde"

    '06/01/17
    Friend Const ExcelProcessName = "excel"
    Friend Const ProcessIdTableName = "tblProcessIDs"
    Friend Const ExcelDataSource = "excel"

    ''' <summary>
    ''' This field is not created here, so it stays Nothing until some code assigns it.
    ''' </summary>
    Friend LicenseChecker As DeployLXLicenseCheck

    ''' <summary>
    ''' Module fields start at their type defaults (False, 0 or Nothing), and a value left by one
    ''' run stays for the next unless reset.
    ''' </summary>
    Friend LinksLoaded As Boolean
    Friend LinkCheckRunning As Boolean
    Friend CurrentLinkName As String
    Friend CurrentLinkStatus As String

    Friend IsVerbose As Boolean
    Friend IsDebugMode As Boolean
    Friend IsPathChecked As Boolean
    Friend IsListChecked As Boolean
    Friend IsCircularDetected As Boolean
    Friend IsExportEnabled As Boolean
    Friend IsWorkspaceOpen As Boolean
    Friend IsDatabaseReady As Boolean
    Friend IsExcelConnected As Boolean
    Friend IsTableFound As Boolean
    Friend IsLinkBroken As Boolean
    Friend IsAccessDenied As Boolean
    Friend IsProcessRunning As Boolean
    Friend IsLicenseValid As Boolean
    Friend IsTraceComplete As Boolean
    Friend IsResultSaved As Boolean
    Friend IsReportReady As Boolean

    Friend ReportText As String
    Friend LinkTable As DataTable
    Friend WorkbookTable As DataTable
    Friend ElapsedTicks As Long

    Friend WorkspacePath As String
    Friend DatabasePath As String
    Friend UserName As String
    Friend MachineName As String
    Friend LastError As String

    Friend LinkCount As Integer
    Friend MissingCount As Integer
    Friend BrokenCount As Integer
    Friend CheckedCount As Integer
    Friend DepthLevel As Integer

    Friend StartTicks As Long
    Friend StopTicks As Long

    Friend TreeViewLinksTable As DataTable
    Friend LastRecordID As Integer
    Friend IsExcel11Found As Boolean
    Friend IsExcel12Found As Boolean

    Friend Const DatabaseMissingMessage As String = "Can't complete operation; Link Tracer Database Does NOT exist!"

    ''' <summary>
    ''' These collections are created at load, unlike the DataTable fields, so items can be added
    ''' without a Nothing check.
    ''' </summary>
    Friend ListedWorkbooks As List(Of String) = New List(Of String)
    Friend VisitedLinks As List(Of String) = New List(Of String)
    Friend SelectedWorkbooks As ArrayList = New ArrayList
    Friend CurrentOperation As String = ""

    ''' <summary>
    ''' Color cannot be a Const type, so these are fields, and any code can reassign them.
    ''' </summary>
    Friend OkColor As Color = Color.Green
    Friend InfoColor As Color = Color.Blue
    Friend ErrorColor As Color = Color.Red

End Module
