Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Collections.ObjectModel
Imports clsLibraryEFT
Imports clsLibraryEFT.Utilities
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.Win32

Module LinkTracerUtil

    ''' <summary>
    ''' Doubles each apostrophe so a value can sit inside a quoted DataTable filter literal; for
    ''' example O'Brien.xls becomes O''Brien.xls.
    ''' </summary>
    Public Function EscapeQuotes(ByVal strIn As String) As String

        Return Regex.Replace(strIn, "\'", "''")

    End Function
#Region " Check registry for MS Excel office 11 App "

    ''' <summary>
    ''' True only when the InstallRoot key exists, has a PATH value, and that folder exists. The key
    ''' is opened read-only.
    ''' </summary>
    Public Function IsExcel11Installed() As Boolean

        Dim baseKey As RegistryKey
        Dim subKey As RegistryKey
        Dim bResults As Boolean

        ' Office 11 = Excel 2003
        baseKey = Registry.LocalMachine
        subKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\Office\11.0\Excel\InstallRoot", False)

        bResults = False

        If subKey Is Nothing Then
            'Excel key doesn't exist
            bResults = False
        Else
            If subKey.GetValue("PATH") Is Nothing Then
                ' version key does NOT exist
                bResults = False
            ElseIf Directory.Exists(CStr(subKey.GetValue("PATH"))) = False Then
                'Technically, it is installed but 'Application' is missing!
                bResults = False
            Else
                bResults = True
            End If
            subKey.Close()
        End If

        Return bResults
    End Function

#End Region
#Region " Check registry for MS Excel office 12 App "

    ''' <summary>
    ''' Same rules as IsExcel11Installed, applied to the 12.0 key.
    ''' </summary>
    Public Function IsExcel12Installed() As Boolean

        Dim baseKey As RegistryKey
        Dim subKey As RegistryKey
        Dim bResults As Boolean

        ' Office 12 = Excel 2007
        baseKey = Registry.LocalMachine
        subKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\Office\12.0\Excel\InstallRoot", False)

        bResults = False

        If subKey Is Nothing Then
            'Excel key doesn't exist
            bResults = False
        Else
            If subKey.GetValue("PATH") Is Nothing Then
                ' version key does NOT exist
                bResults = False
            ElseIf Directory.Exists(CStr(subKey.GetValue("PATH"))) = False Then
                'Technically, it is installed but 'Application' is missing!
                bResults = False
            Else
                bResults = True
            End If
            subKey.Close()
        End If

        Return bResults

    End Function

#End Region
#Region " Add selected Workbook into Treeview or List "

    ''' <summary>
    ''' Fills SelectedWorkbooks with the workbooks for this selection and adds new ones to
    ''' WorkbookTable. SelectedWorkbooks is cleared on each call, whereas ListedWorkbooks keeps
    ''' growing across calls. A path matching the workbook pattern is treated as one file; anything
    ''' else is treated as a folder.
    ''' </summary>
    Public Sub AddWorkbooksFromPath(ByVal sWorkbookFullName As String, _
                                    Optional ByVal bYesToAll As Boolean = False, _
                                    Optional ByVal bSearchSubFolders As Boolean = True)

        Dim bAddLowerFolders As Boolean
        Dim iExistCount As Integer
        Dim iNewCount As Integer ' new files to add to the tree
        Dim oAnswer As DialogResult
        Dim oMatch As Match
        Dim reExcelFileType As Regex
        Dim astSubDirs As ReadOnlyCollection(Of String)
        Dim goUtilities As New clsLibraryEFT.Utilities
        Dim asFileFolderList() As String
        Dim sTemp As String
        Dim sFileName As String
        Dim sPrompt As String
        Dim sFilePath As String
        Dim sFolderFileFilter As String
        Dim sMessage As String

        ' Only with Excel 12 are the newer extensions accepted; otherwise .xls and .xlt only.
        If TracerState.IsExcel12Found = True Then
            sFolderFileFilter = "^(?<Path>.*)[\\/](?<FileName>.*\.(?:xlsx|xlsm|xltx|xltm|xls|xlt))$"
        Else
            sFolderFileFilter = "^(?<Path>.*)[\\/](?<FileName>.*\.(?:xls|xlt))$"
        End If

        reExcelFileType = New Regex(sFolderFileFilter, RegexOptions.IgnoreCase)
        oMatch = reExcelFileType.Match(sWorkbookFullName)

        If oMatch.Success = True Then

            'A single workbook was selected
            sFileName = oMatch.Groups("FileName").ToString
            sFilePath = oMatch.Groups("Path").ToString

            ' The file name serves as the search pattern, so the result is the file itself, or
            ' nothing when it isn't on disk.
            asFileFolderList = Directory.GetFiles(sFilePath, sFileName, SearchOption.TopDirectoryOnly)
            TracerState.SelectedWorkbooks.Clear()

            For Each sWorkbook As String In asFileFolderList
                TracerState.SelectedWorkbooks.Add(sWorkbook)
            Next

        Else

            bAddLowerFolders = False

            'Check now for sub directories!
            astSubDirs = My.Computer.FileSystem.GetDirectories(sWorkbookFullName)

            If astSubDirs.Count > 0 Then
                ' With bSearchSubFolders False, sub-folders are never searched and no question is
                ' asked. bYesToAll includes them without asking.
                If bSearchSubFolders = True Then
                    ' User didn't set option, ask them
                    If bYesToAll = True Then
                        bAddLowerFolders = True
                    Else
                        sMessage = "The folder chosen has sub-folders; include them in the file search?"
                        oAnswer = goUtilities.SystemMessage(sMessage, MsgTitle.Question, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, False, "")
                        Select Case oAnswer
                            Case DialogResult.Yes
                                bAddLowerFolders = True
                        End Select
                    End If
                End If
            End If

            If bAddLowerFolders = True Then

                ' "*.xl*" is wider than the allowed set; the regex below narrows it to the
                ' extensions accepted above.
                asFileFolderList = Directory.GetFiles(sWorkbookFullName, "*.xl*", SearchOption.AllDirectories)
                TracerState.SelectedWorkbooks.Clear()

                For Each sWorkbook As String In asFileFolderList
                    'Go thru list of files - only keep those with Excel extentioned files!
                    If reExcelFileType.Match(sWorkbook).Success = True Then
                        TracerState.SelectedWorkbooks.Add(sWorkbook)
                    End If
                Next

            Else

                asFileFolderList = Directory.GetFiles(sWorkbookFullName, "*.xl*", SearchOption.TopDirectoryOnly)
                TracerState.SelectedWorkbooks.Clear()

                For Each sWorkbook As String In asFileFolderList
                    'Go thru list of files - only keep those with Excel extentioned files!
                    If reExcelFileType.Match(sWorkbook).Success = True Then
                        TracerState.SelectedWorkbooks.Add(sWorkbook)
                    End If
                Next

            End If

        End If

        iNewCount = 0
        iExistCount = 0

        ' The ListedWorkbooks check keeps duplicates out of WorkbookTable, where a repeated path would
        ' break the primary key.
        For Each oWorkbook As Object In TracerState.SelectedWorkbooks
            ' If the filename is not in the datatable add it
            ' If it is already there go to the next file name
            If TracerState.ListedWorkbooks.Contains(CStr(oWorkbook)) = True Then
                iExistCount += 1
            Else
                TracerState.WorkbookTable.Rows.Add(New Object() {oWorkbook})
                TracerState.ListedWorkbooks.Add(CStr(oWorkbook))
                iNewCount = iNewCount + 1
            End If
        Next

        'Show message with new amount added and existing count
        If iExistCount > 0 Then
            ' bYesToAll also suppresses the count message.
            If bYesToAll = False Then

                If iNewCount = 1 Then
                    sPrompt = iNewCount.ToString & " NEW workbook has been added to list."
                Else
                    sPrompt = iNewCount.ToString & " NEW workbooks have been added to list."
                End If

                If iExistCount = 1 Then
                    sTemp = iExistCount.ToString & " workbook selected was already in list!"
                Else
                    sTemp = iExistCount.ToString & " workbooks selected were already in list!"
                End If
                sMessage = sPrompt & vbNewLine & sTemp

                goUtilities.SystemMessage(sMessage, MsgTitle.Info, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, False, "")

            End If
        Else
            If bYesToAll = False Then

                If iNewCount = 1 Then
                    sPrompt = iNewCount.ToString & " NEW workbook has been added to list."
                Else
                    sPrompt = iNewCount.ToString & " NEW workbooks have been added to list."
                End If

                sMessage = sPrompt
                goUtilities.SystemMessage(sMessage, MsgTitle.Info, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, False, "")

            End If

        End If

    End Sub

#End Region
#Region " Write findings to Link Tracer Collection to Survey App's Access database "

    ''' <summary>
    ''' Copies every TreeViewLinksTable row into tblTreeViewLinks. Any error is rethrown, and the
    ''' connection is always closed. ClearControlTables should run first, since RecordID numbering
    ''' restarts at 1 every run.
    ''' </summary>
    Public Function InsertTreeViewLinks() As Boolean

        Dim bResults As Boolean
        Dim iCntRows As Integer
        Dim comDT As System.Data.OleDb.OleDbCommand
        Dim conDT As System.Data.OleDb.OleDbConnection = Nothing
        Dim rowTemp As System.Data.DataRow
        Dim strConnString As String
        Dim strComString As String

        comDT = Nothing

        Try

            'Setup connection to the control database
            strConnString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                            "Data Source=" & TracerState.DatabasePath & ";"

            conDT = New OleDb.OleDbConnection(strConnString)
            conDT.Open()

            'Insert new command object
            comDT = New System.Data.OleDb.OleDbCommand()
            comDT.CommandType = System.Data.CommandType.Text
            comDT.Connection = conDT

            'Insert SQL string
            strComString = ""
            strComString = strComString & " INSERT INTO tblTreeViewLinks"
            strComString = strComString & " ([RecordID], [ParentID], [DisplayName], [ReportName], [Status])"
            strComString = strComString & " VALUES(?,?,?,?,?)"

            ' insert all files (open or closed)
            For Each rowTemp In TracerState.TreeViewLinksTable.Rows

                ' Parameters are positional and cleared for each row; their order must follow the
                ' column list in the INSERT.
                comDT.CommandText = strComString
                comDT.Parameters.Clear()
                comDT.Parameters.AddWithValue("RecordID", rowTemp("RecordID"))
                comDT.Parameters.AddWithValue("ParentID", rowTemp("ParentID"))
                comDT.Parameters.AddWithValue("DisplayName", rowTemp("DisplayName"))
                comDT.Parameters.AddWithValue("ReportName", rowTemp("ReportName"))
                comDT.Parameters.AddWithValue("Status", rowTemp("Status"))

                iCntRows = comDT.ExecuteNonQuery()

            Next

            bResults = True

        Catch exp As Exception

            Throw exp

        Finally

            If Not (comDT Is Nothing) Then
                comDT.Dispose()
            End If

            If Not (conDT Is Nothing) Then
                If (conDT.State <> ConnectionState.Closed) Then
                    conDT.Close()
                End If
                conDT.Dispose()
            End If

        End Try

        Return bResults

    End Function

#End Region
#Region " Clean-up the Link Tracer Collection Database "

    ''' <summary>
    ''' Empties both result tables so a new run's rows don't mix with the last one's. Throws, naming
    ''' the path, when the database file is absent.
    ''' </summary>
    Public Sub ClearControlTables()

        Dim iCntRows As Integer
        Dim comDT As System.Data.OleDb.OleDbCommand
        Dim conDT As System.Data.OleDb.OleDbConnection = Nothing
        Dim strConnString As String
        Dim strComString As String
        Dim sFileAndPath As String

        comDT = Nothing

        Try

            sFileAndPath = TracerState.DatabasePath

            If Not IO.File.Exists(sFileAndPath) = True Then
                Throw New Exception("Missing control database: '" & sFileAndPath & "'!")
            End If

            strConnString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                            "Data Source=" & sFileAndPath & ";"

            conDT = New OleDb.OleDbConnection(strConnString)
            conDT.Open()

            'Insert new command object
            comDT = New System.Data.OleDb.OleDbCommand()
            comDT.CommandType = System.Data.CommandType.Text
            comDT.Connection = conDT

            ' Delete old tblTreeViewLinks
            strComString = ""
            strComString = strComString & " DELETE FROM tblTreeViewLinks"

            comDT.CommandText = strComString
            iCntRows = comDT.ExecuteNonQuery()

            ' Delete old tblSummaryStatus
            strComString = ""
            strComString = strComString & " DELETE FROM tblSummaryStatus"

            comDT.CommandText = strComString
            iCntRows = comDT.ExecuteNonQuery()

        Catch exp As Exception

            Throw exp

        Finally

            If Not (comDT Is Nothing) Then
                comDT.Dispose()
            End If

            If Not (conDT Is Nothing) Then
                If (conDT.State <> ConnectionState.Closed) Then
                    conDT.Close()
                End If
                conDT.Dispose()
            End If

        End Try

    End Sub

#End Region
#Region " Release an object from memory "

    ''' <summary>
    ''' Releases until the COM reference count reaches zero. Errors, such as a non-COM object, are
    ''' swallowed.
    ''' </summary>
    Public Sub ReleaseComObject(ByVal obj As Object)

        ' Call release until the object is freed from memory
        Try
            While System.Runtime.InteropServices.Marshal.ReleaseComObject(obj) > 0
            End While
        Catch
        Finally
            ' obj is ByVal, so this clears only the local copy; callers must clear their own
            ' variable.
            obj = Nothing
        End Try

    End Sub

#End Region
#Region " Create the selected Workbooks DataTable "
    ''' <summary>
    ''' Replaces WorkbookTable, dropping any earlier rows.
    ''' </summary>
    Public Sub CreateWorkbookTable()

        Dim oColumn As DataColumn

        Try

            'Create: Workbooks
            TracerState.WorkbookTable = New System.Data.DataTable()

            'Workbook = Full path + filename.ext
            oColumn = New DataColumn()
            oColumn.ColumnName = "Workbook"
            oColumn.DataType = System.Type.GetType("System.String")
            ' Unique False does not last: making this column the primary key below makes it
            ' unique, so adding a duplicate path raises ConstraintException.
            oColumn.Unique = False
            oColumn.AllowDBNull = False
            oColumn.ReadOnly = False
            TracerState.WorkbookTable.Columns.Add(oColumn)

            ' Setup the primary key and index
            TracerState.WorkbookTable.PrimaryKey = New DataColumn() {TracerState.WorkbookTable.Columns(0)}

        Catch exp As Exception

            Throw exp

        End Try

    End Sub

#End Region
#Region " Create the tree view links DataTable for Link Tracer run "
    ''' <summary>
    ''' Builds the schema once; later calls only clear the rows.
    ''' </summary>
    Public Sub CreateTreeViewLinksTable()

        Try

            If TracerState.TreeViewLinksTable Is Nothing Then
                TracerState.TreeViewLinksTable = New System.Data.DataTable()

                Dim oColumn As DataColumn = New DataColumn()
                oColumn.ColumnName = "RecordID"
                oColumn.DataType = System.Type.GetType("System.Int32")
                oColumn.Unique = True
                oColumn.AllowDBNull = False
                oColumn.ReadOnly = False
                TracerState.TreeViewLinksTable.Columns.Add(oColumn)

                oColumn = New DataColumn()
                oColumn.ColumnName = "ParentID"
                oColumn.DataType = System.Type.GetType("System.Int32")
                oColumn.Unique = False
                oColumn.AllowDBNull = False
                oColumn.ReadOnly = False
                TracerState.TreeViewLinksTable.Columns.Add(oColumn)

                oColumn = New DataColumn()
                oColumn.ColumnName = "DisplayName"
                oColumn.DataType = System.Type.GetType("System.String")
                oColumn.Unique = False
                oColumn.AllowDBNull = True
                oColumn.ReadOnly = False
                TracerState.TreeViewLinksTable.Columns.Add(oColumn)

                oColumn = New DataColumn()
                oColumn.ColumnName = "ReportName"
                oColumn.DataType = System.Type.GetType("System.String")
                oColumn.Unique = False
                oColumn.AllowDBNull = True
                oColumn.ReadOnly = False
                TracerState.TreeViewLinksTable.Columns.Add(oColumn)

                oColumn = New DataColumn()
                oColumn.ColumnName = "Status"
                oColumn.DataType = System.Type.GetType("System.String")
                oColumn.Unique = False
                oColumn.AllowDBNull = True
                oColumn.ReadOnly = False
                TracerState.TreeViewLinksTable.Columns.Add(oColumn)

            Else
                TracerState.TreeViewLinksTable.Clear()
            End If

            ' RecordID numbering restarts at 1 on each run. ParentID 0 is kept for "no parent".
            TracerState.LastRecordID = 0

        Catch exp As Exception

            Throw exp

        End Try

    End Sub
#End Region
#Region "Generic insert option - SELECT-QUERY "
    ''' <summary>
    ''' The reader must be open and not yet read. It is read to the end but left open for the caller
    ''' to close.
    ''' </summary>
    Public Function ReadToDataTable(ByVal reader As IDataReader) As DataTable

        ' The reader passed in must already be open
        Dim newTable As DataTable
        Dim iCnt As Integer
        Dim schemaTable As DataTable = reader.GetSchemaTable()

        newTable = New DataTable

        Dim col As DataColumn
        Dim columnName As String
        Dim tempRow As DataRow
        Dim rowToAdd As DataRow

        'All the columns added to the table
        For iCnt = 0 To schemaTable.Rows.Count - 1

            tempRow = schemaTable.Rows(iCnt)

            'Column name
            columnName = CStr(tempRow("ColumnName"))

            col = New DataColumn(columnName, CType(tempRow("DataType"), Type))
            newTable.Columns.Add(col)
        Next

        'Into the records (table)
        Do While (reader.Read())
            rowToAdd = newTable.NewRow()

            ' Values are copied by ordinal, so the schema order must match the field order.
            For iCnt = 0 To reader.FieldCount - 1
                rowToAdd(iCnt) = reader.GetValue(iCnt)
            Next

            newTable.Rows.Add(rowToAdd)

        Loop

        Return newTable
    End Function

#End Region
#Region " Generate a sequential alphabetic code (A..Z,AA,AB..AZ, BA..etc"

    ''' <summary>
    ''' Gives A..ZZ for 1 through 702. Examples: 1 gives A, 26 gives Z, 27 gives AA, 52 gives AZ, 53
    ''' gives BA and 702 gives ZZ.
    ''' </summary>
    Public Function ToColumnLetters(ByVal val As Integer) As String
        Dim letterCode As String
        Dim iIndex As Integer, first_index As Integer, ch_val As Integer
        Dim char_f As String, char_s As String

        If val <= 26 Then

            'save the letter
            ch_val = 64
            char_f = Chr(ch_val + val)

            'Never more than two letters
            char_s = ""

        Else

            'it's above 26 - at most two letters!
            first_index = val Mod 26
            If first_index = 0 Then

                'Get the multiple of 26 to know what alphabetic combination to lookup!
                iIndex = CInt(Fix(val / 26) - 1)
                ' For an exact multiple of 26 the first letter is one lower and the second is Z;
                ' 52 gives index 1, so the result is AZ.
                char_f = Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", iIndex, 1)
                char_s = "Z"

            Else

                'Get the first leading alphabetic combination to lookup!
                iIndex = CInt(Fix(val / 26))
                char_f = Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", iIndex, 1)

                'Get the second leading alphabetic combination to lookup!
                char_s = Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", first_index, 1)

            End If

        End If

        letterCode = char_f & char_s

        Return letterCode
    End Function

#End Region
#Region " Open the Link Tracer database in the Access Runtime "

    ''' <summary>
    ''' Opens the result database only when IsResultSaved is set. The launcher path is read from a
    ''' location file beside the application.
    ''' </summary>
    Public Sub LaunchAccessRuntime()

        Dim iExitCode As Integer
        Dim oReader As System.IO.StreamReader
        Dim oMatch As Match
        Dim oProcess As System.Diagnostics.Process
        Dim oUtilities As New clsLibraryEFT.Utilities

        iExitCode = -1

        Dim sLocationFile As String
        Dim sLocationPath As String
        Dim sRuntimePath As String = ""
        Dim sArguments As String
        Dim sContents As String
        Dim sProgramToRun As String
        Dim sPattern As String
        Dim sMessage As String

        If TracerState.IsResultSaved = True Then

            sLocationFile = TracerState.RuntimeLocationFileName
            sLocationPath = Startup.AppDirectory & "\" & sLocationFile

            If sLocationFile.Length = 0 OrElse Not File.Exists(sLocationPath) Then
                sMessage = "Access Runtime Support Component Missing!"
                oUtilities.SystemMessage(sMessage, MsgTitle.Exclamation, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, False, "")
                Exit Sub
            End If

            ' Read the location of the runtime launcher
            oReader = New System.IO.StreamReader(sLocationPath)
            sContents = oReader.ReadToEnd()
            oReader.Close()

            ' (.*) doesn't cross a line break and runs to the last ">" on the line, so the tag and
            ' its path must share one line.
            sPattern = "<SAGEKEYEXE:(.*)>"
            oMatch = Regex.Match(sContents, sPattern)
            If oMatch.Success Then
                sRuntimePath = oMatch.Groups(1).Value
            End If

            If Not File.Exists(sRuntimePath) Then
                sMessage = "Access Runtime Support Component Missing! " & sRuntimePath
                oUtilities.SystemMessage(sMessage, MsgTitle.Exclamation, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, False, "")
                Exit Sub
            End If

            sProgramToRun = sRuntimePath.Trim()
            ' Quoted so a database path with spaces stays a single argument.
            sArguments = "/runtime """ & TracerState.DatabasePath & """"

            oProcess = New System.Diagnostics.Process
            oProcess.StartInfo.FileName = sProgramToRun
            oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            oProcess.StartInfo.Arguments = sArguments

            Try

                oProcess.Start()
                ' Blocks the calling thread until the launched program closes. Any exit code other
                ' than 0, including -1 when it never exited, is reported as a start problem.
                oProcess.WaitForExit()

                If oProcess.HasExited Then
                    iExitCode = oProcess.ExitCode
                End If

                Select Case iExitCode
                    Case 0
                        ' Normal exit
                    Case Else
                        sMessage = "Problem starting process!" & vbNewLine & _
                            "oProcess.StartInfo.FileName : " & oProcess.StartInfo.FileName & vbNewLine & _
                            "oProcess.StartInfo.Arguments : " & oProcess.StartInfo.Arguments
                        oUtilities.SystemMessage(sMessage, MsgTitle.Error, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, False, "")
                End Select

            Catch exp As Exception

                sMessage = "Problem starting process!" & vbNewLine & _
                    "oProcess.StartInfo.FileName : " & oProcess.StartInfo.FileName & vbNewLine & _
                    "oProcess.StartInfo.Arguments : " & oProcess.StartInfo.Arguments
                oUtilities.SystemMessage(sMessage, MsgTitle.Error, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, False, "")

            End Try

        Else

            sMessage = TracerState.DatabaseMissingMessage
            oUtilities.SystemMessage(sMessage, MsgTitle.Info, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, False, "")

        End If

    End Sub

#End Region
#Region " Open MS Help file, starts as external app "

    ''' <summary>
    ''' Starts the help file through its file association, after checking that a viewer exists.
    ''' </summary>
    Public Sub OpenHelpFile()
        '# open up the help file...
        Dim oProcess As System.Diagnostics.Process
        Dim oUtilities As New clsLibraryEFT.Utilities
        Dim sArguments As String
        Dim sHelpFile As String
        Dim sProgramToRun As String = ""
        Dim sHelpViewer As String
        Dim sMessage As String

        sArguments = ""
        oProcess = Nothing

        Try

            ' A viewer already running for this user is left alone, and no second one is started.
            If oUtilities.OwnerProcessIsRunning(New String() {"winhlp32.exe"}, System.Environment.UserName) Then
                Exit Sub
            End If

            ' The viewer is looked for in the parent folder of the system directory.
            sHelpViewer = Path.GetDirectoryName(System.Environment.SystemDirectory) & "\Winhelp.exe"
            If Not File.Exists(sHelpViewer) Then

                sMessage = "Help File Support Component Missing! " & sHelpViewer
                oUtilities.SystemMessage(sMessage, MsgTitle.Exclamation, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, False, "")
                Exit Sub

            End If

            sHelpFile = Startup.AppDirectory & "\WorkbookLinkTracer.hlp"

            If Not File.Exists(sHelpFile) Then

                sMessage = "Help File Support Component Missing! " & sHelpFile
                oUtilities.SystemMessage(sMessage, MsgTitle.Exclamation, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, False, "")
                Exit Sub

            End If

            sProgramToRun = sHelpFile
            sArguments = ""

            oProcess = New System.Diagnostics.Process
            oProcess.StartInfo.FileName = sProgramToRun
            oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            oProcess.StartInfo.Arguments = sArguments

            oProcess.Start()

        Catch exp As Exception

            sMessage = "Problem starting process!" & vbNewLine & _
                "oProcess.StartInfo.FileName : " & oProcess.StartInfo.FileName & vbNewLine & _
                "oProcess.StartInfo.Arguments : " & oProcess.StartInfo.Arguments

            oUtilities.SystemMessage(sMessage, MsgTitle.Error, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, False, "")

        End Try

    End Sub

#End Region
#Region "Trace the links of the chosen files - Main Processing"

    ''' <summary>
    ''' Records one workbook and, depth first, every workbook it links to, as rows of TreeViewLinksTable
    ''' joined by ParentID to RecordID. iParentWorkbookID is 0 for a selected top-level workbook.
    ''' oExcelApp must already be running and is left open for the caller. Statuses are &lt;OK&gt;,
    ''' &lt;OK&gt;&lt;NO LINKS&gt;, &lt;NO ACCESS&gt;, &lt;NO ACCESS PWD&gt;, &lt;CIRCULAR LINK&gt;
    ''' and &lt;MISSING FROM PATH&gt;, with &lt;NOT IN LIST&gt; appended for links outside the
    ''' chosen set.
    ''' </summary>
    Public Function TraceWorkbookLinks(ByVal sWorkbookPathName As String, _
                                       ByVal iParentWorkbookID As Integer, _
                                       ByRef oExcelApp As Excel.Application) As Boolean

        Dim bPasswordProtected As Boolean
        Dim bLinksOkay As Boolean
        Dim iRecord As Integer
        Dim rowNew As System.Data.DataRow
        Dim roFind() As DataRow
        Dim oLinkSources As Object
        Dim oLinkList As Array
        Dim oMatchFirst As Match
        Dim rxExcelFileType As Regex
        Dim sChildFileName As String
        Dim sChildPath As String
        Dim sChildFolder As String
        Dim sFilter As String
        Dim sWorkbookFileName As String
        Dim sWorkbookPath As String
        Dim sParentPathName As String
        Dim sParentFolder As String
        Dim sDisplayNameClean As String
        Dim sLinkRaw As String
        Dim oWorkbook As Excel.Workbook = Nothing
        Dim oChildWorkbook As Excel.Workbook = Nothing

        sParentPathName = ""  'Full path & FileName of the parent
        sParentFolder = ""
        sWorkbookPath = ""
        sWorkbookFileName = ""
        sChildFolder = ""
        sChildFileName = ""

        Try

            ' Path takes everything before the last backslash or slash, because .* is greedy, and FileName
            ' the rest. For example "C:\a\b\c.xls" gives Path "C:\a\b" and FileName "c.xls". A
            ' path with another extension doesn't match, and both groups then give "".
            rxExcelFileType = New Regex("^(?<Path>.*)[\\/](?<FileName>.*\.(?:xlsx|xlsm|xltx|xltm|xls|xlt))$", RegexOptions.IgnoreCase)

            ' Get the path of the parent workbook, if there is one
            If iParentWorkbookID <> 0 Then

                ' The parent's folder is used only to shorten ReportName. The parent record must
                ' already be in TreeViewLinksTable, since roFind(0) is read without a check.
                sFilter = "[RecordID] = " & iParentWorkbookID.ToString

                roFind = TracerState.TreeViewLinksTable.Select(sFilter)
                sParentPathName = CStr(roFind(0)("DisplayName"))

                oMatchFirst = rxExcelFileType.Match(sParentPathName)

                sParentFolder = oMatchFirst.Groups("Path").ToString

            Else

                'Clean-up for base file
                sParentFolder = ""

            End If

            ' Save the workbook path and name
            oMatchFirst = rxExcelFileType.Match(sWorkbookPathName)
            sWorkbookPath = oMatchFirst.Groups("Path").ToString
            sWorkbookFileName = oMatchFirst.Groups("FileName").ToString

            ' The open passes UpdateLinks False, ReadOnly True and an empty Password, so links are
            ' not refreshed and a protected workbook fails instead of asking for a password. Any
            ' failure in this block, whether from the open, LinkSources or the close, goes to the
            ' Catch below. That records the workbook as <NO ACCESS PWD> or <NO ACCESS> and leaves
            ' without tracing its links. The path enters VisitedLinks before the open, so a
            ' workbook that can't be opened is still reported as circular when it is reached
            ' again, not reopened.
            Try

                ' Remember the workbook to avoid circular links
                TracerState.VisitedLinks.Add(sWorkbookPathName)

                ' Open read-only; a password protected workbook raises an error
                oWorkbook = oExcelApp.Workbooks.Open(sWorkbookPathName, False, True, , "")
                oExcelApp.Visible = False

                oLinkSources = oWorkbook.LinkSources(Excel.XlLinkType.xlExcelLinks)
                ' Closed right after its link list is read and before any child is opened, so at
                ' most one workbook is open at a time through the recursion. Setting the variable
                ' to Nothing keeps the Finally block from closing it a second time.
                oWorkbook.Close(False)
                oWorkbook = Nothing

                oLinkList = DirectCast(oLinkSources, Array)

                ' LinkSources returns nothing when the workbook has no Excel links.
                ' SaveLinkSummary reads <NO LINKS> as "does not link to others".
                If oLinkList Is Nothing Then
                    sLinkRaw = "<OK><NO LINKS>"
                Else
                    sLinkRaw = "<OK>"
                End If

                ' Check if the file name is already in the datatable for this parent
                sDisplayNameClean = EscapeQuotes(sWorkbookPathName)
                ' Quotes are doubled because the path sits inside a quoted literal of the Select
                ' filter. The pair (ParentID, DisplayName) is kept unique. When the caller added
                ' this workbook's row before recursing, the check finds that row, and a workbook
                ' without links gets <NO LINKS> after the caller's <OK>.
                sFilter = "[ParentID] = " & iParentWorkbookID.ToString & " AND [DisplayName] = '" & _
                    sDisplayNameClean & "'"
                roFind = TracerState.TreeViewLinksTable.Select(sFilter)

                ' If it is not
                '   then add
                '   else skip 
                If roFind.Length = 0 Then

                    rowNew = TracerState.TreeViewLinksTable.NewRow()
                    TracerState.LastRecordID = TracerState.LastRecordID + 1
                    iRecord = TracerState.LastRecordID
                    rowNew("RecordID") = iRecord
                    rowNew("ParentID") = iParentWorkbookID
                    rowNew("DisplayName") = sWorkbookPathName
                    rowNew("Status") = sLinkRaw

                    ' Example: parent C:\a\p.xls, workbook C:\a\c.xls gives ReportName "c.xls";
                    ' workbook C:\b\c.xls keeps the full path. A top-level workbook has an empty
                    ' parent folder, so it always keeps its full path.
                    If sWorkbookPath = sParentFolder Then
                        rowNew("ReportName") = sWorkbookFileName
                    Else
                        rowNew("ReportName") = sWorkbookPathName
                    End If

                    TracerState.TreeViewLinksTable.Rows.Add(rowNew)

                Else

                    roFind(0)("Status") = CStr(roFind(0)("Status")).Replace("<OK>", sLinkRaw)

                End If

            Catch ex As System.Exception

                ' The password case is told apart only by Excel's message text; any other wording,
                ' or any other failure, is recorded as <NO ACCESS>.
                If Regex.Match(ex.Message, "the\spassword\syou\ssupplied\sis\snot\scorrect", RegexOptions.IgnoreCase).Success Then

                    sLinkRaw = "<NO ACCESS PWD>"

                Else

                    sLinkRaw = "<NO ACCESS>"

                End If

                sDisplayNameClean = EscapeQuotes(sWorkbookPathName)
                sFilter = "[ParentID] = " & iParentWorkbookID.ToString & " AND [DisplayName] = '" & _
                    sDisplayNameClean & "'"
                roFind = TracerState.TreeViewLinksTable.Select(sFilter)

                ' If it is not
                '   then add
                '   else skip 
                If roFind.Length = 0 Then

                    rowNew = TracerState.TreeViewLinksTable.NewRow()
                    TracerState.LastRecordID = TracerState.LastRecordID + 1
                    iRecord = TracerState.LastRecordID
                    rowNew("RecordID") = iRecord
                    rowNew("ParentID") = iParentWorkbookID
                    rowNew("DisplayName") = sWorkbookPathName
                    rowNew("Status") = sLinkRaw

                    If sWorkbookPath = sParentFolder Then
                        rowNew("ReportName") = sWorkbookFileName
                    Else
                        rowNew("ReportName") = sWorkbookPathName
                    End If

                    TracerState.TreeViewLinksTable.Rows.Add(rowNew)

                End If
                Exit Function

            End Try

            'check for nothing - no links
            '   else process the links
            If Not oLinkList Is Nothing Then

                ' The links hang off the record just added
                iParentWorkbookID = TracerState.LastRecordID

                ' From here iParentWorkbookID is this workbook's own RecordID, read from LastRecordID
                ' on the basis that the last row added is this workbook's; every link row below
                ' hangs off it. LinkSources gives a 1-based array, so the sort keeps it 1-based
                ' and the loop runs 1 to UBound; links are recorded in alphabetical order.
                System.Array.Sort(oLinkList)

                For iIndex As Integer = 1 To UBound(oLinkList)

                    ' Grab the link text
                    sChildPath = CStr(oLinkList(iIndex))

                    ' Find the parent record
                    sFilter = "[RecordID] = " & iParentWorkbookID.ToString
                    roFind = TracerState.TreeViewLinksTable.Select(sFilter)
                    sParentPathName = CStr(roFind(0)("DisplayName"))

                    oMatchFirst = rxExcelFileType.Match(sParentPathName)

                    sParentFolder = oMatchFirst.Groups("Path").ToString

                    oMatchFirst = rxExcelFileType.Match(sChildPath)

                    sChildFolder = oMatchFirst.Groups("Path").ToString
                    sChildFileName = oMatchFirst.Groups("FileName").ToString

                    ' Don't loop (reset a file and start processing it all over again)
                    If TracerState.VisitedLinks.Contains(sChildPath) Then

                        ' VisitedLinks lasts through the whole recursion, so a link to any
                        ' workbook already traced is recorded here as circular and not followed,
                        ' whether that workbook is an ancestor or not.
                        sLinkRaw = "<CIRCULAR LINK>"

                        rowNew = TracerState.TreeViewLinksTable.NewRow()
                        TracerState.LastRecordID = TracerState.LastRecordID + 1
                        iRecord = TracerState.LastRecordID
                        rowNew("RecordID") = iRecord
                        rowNew("ParentID") = iParentWorkbookID
                        rowNew("DisplayName") = sChildPath
                        rowNew("Status") = sLinkRaw

                        If sChildFolder = sParentFolder Then
                            rowNew("ReportName") = sChildFileName
                        Else
                            rowNew("ReportName") = sChildPath
                        End If

                        TracerState.TreeViewLinksTable.Rows.Add(rowNew)

                    Else

                        ' Add the link to the list in order to avoid circular links!
                        TracerState.VisitedLinks.Add(sChildPath)

                        ' The linked file might not exist because of a move or rename
                        If File.Exists(sChildPath) = True Then

                            ' bPasswordProtected is read only when the open failed, so a value left
                            ' over from an earlier pass doesn't matter after a successful open.
                            bLinksOkay = True

                            Try

                                ' Open read-only just to test access
                                oChildWorkbook = oExcelApp.Workbooks.Open(sChildPath, False, True)
                                oChildWorkbook.Close(False)
                                oChildWorkbook = Nothing

                            Catch ex As System.Exception

                                If Regex.Match(ex.Message, "the\spassword\syou\ssupplied\sis\snot\scorrect", RegexOptions.IgnoreCase).Success Then
                                    bPasswordProtected = True
                                Else
                                    bPasswordProtected = False
                                End If
                                bLinksOkay = False

                            End Try

                            If bLinksOkay = True Then
                                sLinkRaw = "<OK>"
                            ElseIf bPasswordProtected = True Then
                                sLinkRaw = "<NO ACCESS PWD>"
                            Else
                                sLinkRaw = "<NO ACCESS>"
                            End If

                            ' Is the linked file in our fileset?
                            If TracerState.SelectedWorkbooks.Contains(sChildPath) = False Then

                                ' <NOT IN LIST> is appended when the link points outside the
                                ' workbooks chosen for this run (SelectedWorkbooks), giving for example
                                ' "<OK><NOT IN LIST>".
                                If sLinkRaw = "" Then
                                    sLinkRaw = "<NOT IN LIST>"
                                Else
                                    sLinkRaw = sLinkRaw & "<NOT IN LIST>"
                                End If

                            End If

                            sDisplayNameClean = EscapeQuotes(sChildPath)
                            sFilter = "[ParentID] = " & iParentWorkbookID.ToString & " AND [DisplayName] = '" & _
                             sDisplayNameClean & "'"
                            roFind = TracerState.TreeViewLinksTable.Select(sFilter)

                            ' If it is not
                            '   then add
                            '   else skip 
                            If roFind.Length = 0 Then

                                rowNew = TracerState.TreeViewLinksTable.NewRow()
                                TracerState.LastRecordID = TracerState.LastRecordID + 1
                                iRecord = TracerState.LastRecordID
                                rowNew("RecordID") = iRecord
                                rowNew("ParentID") = iParentWorkbookID
                                rowNew("DisplayName") = sChildPath
                                rowNew("Status") = sLinkRaw

                                If sChildFolder = sParentFolder Then
                                    rowNew("ReportName") = sChildFileName
                                Else
                                    rowNew("ReportName") = sChildPath
                                End If

                                TracerState.TreeViewLinksTable.Rows.Add(rowNew)

                                ' The child row was added just above, so LastRecordID equals its
                                ' RecordID. The recursive call gets this workbook's record as
                                ' parent, finds the child row already present under it, adds
                                ' <NO LINKS> to the status set here when the child has no links,
                                ' and takes LastRecordID as the parent for the child's own links.
                                ' Adding any row between that Rows.Add and this call would hang
                                ' the grandchildren off the wrong record.
                                ' Recursion follows only links that opened cleanly and that don't
                                ' name the workbook being traced (compared without case).
                                If UCase(sWorkbookPathName) <> UCase(sChildPath) Then
                                    ' Only recurse if the file could be opened
                                    If bLinksOkay = True Then
                                        ' Time to recurse into the linked child file
                                        TraceWorkbookLinks(sChildPath, iParentWorkbookID, oExcelApp)
                                    End If
                                End If

                            End If

                        Else

                            ' Marked as missing, or missing and also not in the list
                            If TracerState.SelectedWorkbooks.Contains(sChildPath) Then
                                ' A missing file is recorded but never opened or followed.
                                sLinkRaw = "<MISSING FROM PATH>"
                            Else
                                sLinkRaw = "<MISSING FROM PATH><NOT IN LIST>"
                            End If

                            sDisplayNameClean = EscapeQuotes(sChildPath)
                            sFilter = "[ParentID] = " & iParentWorkbookID.ToString & " AND [DisplayName] = '" & _
                                sDisplayNameClean & "'"
                            roFind = TracerState.TreeViewLinksTable.Select(sFilter)

                            ' If it is not
                            '   then add
                            '   else skip 
                            If roFind.Length = 0 Then

                                rowNew = TracerState.TreeViewLinksTable.NewRow()
                                TracerState.LastRecordID = TracerState.LastRecordID + 1
                                iRecord = TracerState.LastRecordID
                                rowNew("RecordID") = iRecord
                                rowNew("ParentID") = iParentWorkbookID
                                rowNew("DisplayName") = sChildPath
                                rowNew("Status") = sLinkRaw

                                If sChildFolder = sParentFolder Then
                                    rowNew("ReportName") = sChildFileName
                                Else
                                    rowNew("ReportName") = sChildPath
                                End If

                                TracerState.TreeViewLinksTable.Rows.Add(rowNew)

                            End If

                        End If

                    End If

                Next

            End If

        Catch exp As Exception

            Throw exp

        Finally

            ' Clean up the workbooks but leave the Excel application for another workbook
            If Not oWorkbook Is Nothing Then

                'close the workbook
                oWorkbook.Close(SaveChanges:=False)
                ' Reached only when an exception left a workbook open. It is closed without
                ' saving, and the Excel application is left running for the caller.
                oWorkbook = Nothing

            End If

            If Not oChildWorkbook Is Nothing Then

                'close the workbook
                oChildWorkbook.Close(SaveChanges:=False)
                oChildWorkbook = Nothing

            End If

        End Try

    End Function

#End Region
#Region " Save detail link workbook load status into the database "

    ''' <summary>
    ''' Builds one tblSummaryStatus row for each distinct DisplayName in tblTreeViewLinks, so
    ''' InsertTreeViewLinks must already have run for this trace. Any database error is rethrown
    ''' after the connection is closed.
    ''' </summary>
    Public Function SaveLinkSummary() As Boolean

        Dim bWorkbookFound As Boolean
        Dim bLinksToOthers As Boolean
        Dim bMissing As Boolean
        Dim bNoAccess As Boolean
        Dim bOthersLinkToMe As Boolean
        Dim iInsertResult As Integer
        Dim iParentID As Integer
        Dim comDT As System.Data.OleDb.OleDbCommand
        Dim comSD As System.Data.OleDb.OleDbCommand
        Dim conDT As System.Data.OleDb.OleDbConnection = Nothing

        comDT = Nothing
        comSD = Nothing

        Dim roFind() As DataRow
        Dim dtReader As System.Data.OleDb.OleDbDataReader
        Dim listOfLinks As New List(Of String)
        Dim sStatus As String
        Dim strConnString As String
        Dim sWorkbookPathName As String
        Dim strComString As String
        Dim sWorkbookCleanName As String
        Dim strComInsert As String
        Dim bResults As Boolean

        Try

            'Setup connection to the control database
            strConnString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                            "Data Source=" & TracerState.DatabasePath & ";"

            conDT = New OleDb.OleDbConnection(strConnString)
            conDT.Open()

            'Insert new command object
            comDT = New System.Data.OleDb.OleDbCommand()
            comDT.CommandType = System.Data.CommandType.Text
            comDT.Connection = conDT

            comSD = New System.Data.OleDb.OleDbCommand()
            comSD.CommandType = System.Data.CommandType.Text
            comSD.Connection = conDT

            ' Fill a list with the distinct workbook names of the DB table

            strComString = ""
            strComString = strComString & " Select Distinct [DisplayName]"
            strComString = strComString & " FROM tblTreeViewLinks"
            comDT.CommandText = strComString

            dtReader = comDT.ExecuteReader()

            While dtReader.Read

                listOfLinks.Add(CStr(dtReader("DisplayName")))

            End While

            dtReader.Close()

            strComString = ""
            strComString = strComString & " Select [ParentID], [DisplayName], [Status]"
            strComString = strComString & " FROM tblTreeViewLinks"
            strComString = strComString & " WHERE [DisplayName] = ?"

            strComInsert = ""
            strComInsert = strComInsert & " INSERT INTO tblSummaryStatus"
            strComInsert = strComInsert & " ([WorkbookName], [InList], [LinksToOthers], [OthersLinkToIt], [NoAccess], [Missing], [Notes])"
            strComInsert = strComInsert & " VALUES(?,?,?,?,?,?,?)"

            For Each sWorkbookPathName In listOfLinks

                ' Reset the flags for each file
                bWorkbookFound = False
                ' LinksToOthers starts True. It is cleared by any status that means this
                ' workbook's links were absent or could not be read.
                bLinksToOthers = True
                bOthersLinkToMe = False
                bNoAccess = False
                bMissing = False

                ' Quotes are doubled for the Select filter. InList is True only when the path is
                ' one of the workbooks the user selected (WorkbookTable).
                sWorkbookCleanName = EscapeQuotes(sWorkbookPathName)

                ' Was the workbook one of the selected ones?
                roFind = TracerState.WorkbookTable.Select("[Workbook] = '" & sWorkbookCleanName & "'")
                If roFind.Length > 0 Then
                    bWorkbookFound = True
                End If

                ' Read every entry of the file in the Link Tracer table
                comDT.CommandText = strComString
                comDT.Parameters.Clear()
                comDT.Parameters.AddWithValue("DisplayName", sWorkbookPathName)

                dtReader = comDT.ExecuteReader

                While dtReader.Read

                    ' ParentID 0 marks a selected top-level workbook, so any row with a parent
                    ' above 0 means some workbook links here.
                    iParentID = CInt(dtReader("ParentID"))

                    ' Another workbook links to this one
                    If iParentID > 0 Then
                        bOthersLinkToMe = True
                    End If

                    sStatus = CStr(dtReader("Status"))

                    If sStatus.Contains("<NO LINKS>") Then
                        bLinksToOthers = False
                    ElseIf sStatus.Contains("<NO ACCESS>") Then
                        bLinksToOthers = False
                    ElseIf sStatus.Contains("<NO ACCESS PWD>") Then
                        bLinksToOthers = False
                    ElseIf sStatus.Contains("<MISSING FROM PATH>") Then
                        bLinksToOthers = False
                    End If

                    ' No access, flag
                    If sStatus.Contains("<NO ACCESS>") OrElse sStatus.Contains("<NO ACCESS PWD>") Then
                        bNoAccess = True
                    End If

                    ' Moved somewhere else or just missing
                    If sStatus.Contains("<MISSING FROM PATH>") Then
                        bMissing = True
                    End If

                End While

                ' The reader is closed before the insert runs on the same connection.
                dtReader.Close()

                ' Jet parameters are positional, so the AddWithValue order must match the column
                ' list; the names are ignored.
                comSD.CommandText = strComInsert
                comSD.Parameters.Clear()
                comSD.Parameters.AddWithValue("WorkbookName", sWorkbookPathName)
                comSD.Parameters.AddWithValue("InList", bWorkbookFound)
                comSD.Parameters.AddWithValue("LinksToOthers", bLinksToOthers)
                comSD.Parameters.AddWithValue("OthersLinkToIt", bOthersLinkToMe)
                comSD.Parameters.AddWithValue("NoAccess", bNoAccess)
                comSD.Parameters.AddWithValue("Missing", bMissing)
                comSD.Parameters.AddWithValue("Notes", " ")

                iInsertResult = comSD.ExecuteNonQuery()

            Next

            bResults = True

        Catch exp As Exception

            Throw exp

        Finally

            If Not (comDT Is Nothing) Then
                comDT.Dispose()
            End If
            If Not (comSD Is Nothing) Then
                comSD.Dispose()
            End If

            If Not (conDT Is Nothing) Then
                If (conDT.State <> ConnectionState.Closed) Then
                    conDT.Close()
                End If
                conDT.Dispose()
            End If

        End Try

        Return bResults

    End Function

#End Region

End Module
