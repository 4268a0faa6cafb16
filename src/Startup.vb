''' <summary>
''' Startup order matters: logs are trimmed first, then licensing, drive and component checks, then
''' Excel cleanup, and only then the main window opens.
''' </summary>
Module Startup
    ''' <summary>
    ''' All upper case, so comparing it with an upper-cased web response makes the match
    ''' case-insensitive.
    ''' </summary>
    Public Const DisabledLicenseMarker As String = "<~DISABLED~>"
    Public Const AppName As String = "WorkbookLinkTracer"
    Public AppDirectory As String

#Region "--- Main - - - - - - - - - - - - - - - - - - -"
    ''' <summary>
    ''' Windows Forms needs the entry thread to be single-threaded apartment.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        Dim blnDisabled As Boolean
        Dim errlog As clsLibraryEFT.ErrorLog
        Dim applog As clsLibraryEFT.AppLog                  ' application specific logging object
        Dim fi As System.IO.FileInfo
        Dim dt As Date
        Dim li As clsLicense.License
        Dim lh As clsLibraryEFT.LicensingHelper
        Dim ul As clsLibraryEFT.UsageLogging
        Dim au As clsLibraryEFT.AutomationControl
        Dim util As clsLibraryEFT.Utilities
        Dim strMsg As String
        Dim strAppInfo As String
        Dim strAppLogFilename As String
        Dim strErrorLogFilename As String
        Dim strWebResp As String
        Dim strCompName As String = ""
        Dim strNow As String
        Dim strThisEXEPathAndName As String
        Dim strThisEXEDrive As String


        strCompName = ""
        strNow = ""

        ' set up the application error log object
        errlog = Nothing

        ' set up the application log object
        applog = Nothing

        ' set up converting object to datetime variables
        fi = Nothing
        dt = Nothing

        ' set up the objects that the program will use
        util = Nothing
        ul = Nothing
        au = Nothing
        lh = Nothing
        li = Nothing

        ' set path to valid file
        strThisEXEPathAndName = Reflection.Assembly.GetExecutingAssembly.Location
        ' Components are located beside the executable, not in the working directory; e.g.
        ' C:\Tools\WLT\WorkbookLinkTracer.exe gives AppDirectory C:\Tools\WLT.
        fi = My.Computer.FileSystem.GetFileInfo(strThisEXEPathAndName)

        ' determine exe path
        AppDirectory = fi.DirectoryName

        Try

            ' ##########################
            ' Set-Up General Application Items
            ' ##########################

            util = New clsLibraryEFT.Utilities

            ' start by setting up application logging
            errlog = New clsLibraryEFT.ErrorLog

            ' set up the path and file to be used
            strErrorLogFilename = errlog.LogPathAndFileName

            ' check to see if the logfile from a previous day exists
            If System.IO.File.Exists(strErrorLogFilename) Then
                ' the file already exists...check to see when it was last updated....if the file was NOT last modified today then
                ' this is the first time this program has been used on this day.
                fi = New System.IO.FileInfo(strErrorLogFilename)
                ' Each log is kept only while it was last written today, by local date; a log last
                ' written yesterday at 23:59 is deleted at the first start today.
                dt = fi.LastWriteTime
                ' if the file was last updated previously....
                If dt.Date <> Date.Today Then
                    ' get rid of it
                    System.IO.File.Delete(strErrorLogFilename)
                End If
                ' default case is that the file does not already exist
            Else
                ' don't need to do anything...
                ' a new error log file will be created
            End If

            ' if the application throws an exeception then run this sub before the application closes
            AddHandler Windows.Forms.Application.ThreadException, AddressOf util.LastChanceErrorHandlerForm

            ' then set up the application specific logging object
            applog = New clsLibraryEFT.AppLog

            ' set up the path and file to be used
            strAppLogFilename = applog.LogPathAndFileName

            ' check to see if the logfile from a previous day exists
            If System.IO.File.Exists(strAppLogFilename) Then
                ' the file already exists...check to see when it was last updated....if the file was NOT last modified today then
                ' this is the first time this program has been used on this day.
                fi = New System.IO.FileInfo(strAppLogFilename)
                ' Same once-a-day rule as the error log above.
                dt = fi.LastWriteTime
                ' if the file was last updated previously....
                If dt.Date <> Date.Today Then
                    ' get rid of it
                    System.IO.File.Delete(strAppLogFilename)
                End If
                ' default case is that the file does not already exist
            Else
                ' don't need to do anything...
                ' a new log file will be created
            End If

            ' set-up licensing mechanisms
            TracerState.LicenseChecker = New DeployLXLicenseCheck
            ' Validation runs before any check below; a NoLicenseException from it ends Main
            ' through the Catch at the end without an error log entry.
            TracerState.LicenseChecker.Validate()

            ' start the logging process...initial entry
            ' get this systems name
            strCompName = System.Environment.MachineName.ToUpper

            TracerState.IsExcel11Found = LinkTracerUtil.IsExcel11Installed()

            TracerState.IsExcel12Found = LinkTracerUtil.IsExcel12Installed()

            ' Only used in the message; C:\Tools\WLT gives C:\, a UNC path gives its
            ' \\server\share root.
            strThisEXEDrive = System.IO.Path.GetPathRoot(AppDirectory)

            ' make sure program is running from the hard drive
            If util.DriveIsLocal(AppDirectory) <> True Then
                strMsg = "Drive '" & strThisEXEDrive & "' is not a local drive; this software must be run from a local hard drive; please email support@tracer-help.example for assistance!" _
                            & System.Environment.NewLine & System.Environment.NewLine _
                            & "A copy of this message can be found in the log file:" _
                            & System.Environment.NewLine & applog.LogPathAndFileName
                ' Written before the dialog, so the log file named in the message already holds
                ' this text.
                applog.Write(strMsg, True)
                Console.WriteLine(strMsg)
                util.SystemMessage(strMsg, clsLibraryEFT.Utilities.MsgTitle.Critical, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, False, "Software Must Be On Local Drive!")
                ' Returning here skips Application.Run and the closing log entry; the same holds
                ' for every Exit Sub below.
                Exit Sub
            End If

            ' ##########################
            ' Begin - Check for License Functionality
            ' ##########################

            ' get a usage logging object set-up
            ul = New clsLibraryEFT.UsageLogging

            ' get the license object to gather customer information
            li = New clsLicense.License

            ' get the licensing helper library set-up
            lh = New clsLibraryEFT.LicensingHelper

            ' put customer information in the application log
            strAppInfo = "Customer Name: " & li.CustomerName & System.Environment.NewLine _
                            & "Customer ID: " & li.CustomerID & System.Environment.NewLine _
                            & "Product Name: " & li.ProductName & System.Environment.NewLine _
                            & "Product ID: " & li.ProductID & System.Environment.NewLine _
                            & "Copy ID: " & li.CopyID

            ul.CustomerID = li.CustomerID
            ul.ProductID = li.ProductID
            ul.CopyID = li.CopyID
            ' Trial licenses leave the serial number out of the usage record.
            If TracerState.LicenseChecker.IsTrial Then
                ul.MiscInfo = li.CustomerName & " / " & li.ProductName
            Else
                ul.MiscInfo = li.CustomerName & " / " & li.ProductName & " / " & TracerState.LicenseChecker.GetSerialNumber
            End If

            ' read the prior web response field
            strWebResp = lh.ReadLastWebResponse

            ' if the result from the last web response was not successful then
            If lh.Success <> True Then
                ' inform the user that something went wrong
                strMsg = lh.LastErrorText
                ' write the message to the app log and display it
                Licensing_Failure_Message(strMsg, strAppInfo, applog)
                ' exit this program
                Exit Sub
            Else
                ' check to see if the license has been manually disabled
                If strWebResp.ToUpper = DisabledLicenseMarker Then
                    ' The stored response from the previous start is what this flag reflects; it
                    ' is set only when reading it succeeded.
                    blnDisabled = True
                Else
                    blnDisabled = False
                End If
            End If

            ' track product usage
            ul.Log_Product_Usage()

            ' take a look at the response...was is successful?
            If ul.Success = True Then

                ' check to see if the web site actually responded to the request
                If ul.WebsiteResponded = True Then

                    ' write the response to the registry
                    lh.WriteLastWebResponse(ul.WebSiteResponse)

                    ' take a look at the response...was is successful?
                    If lh.Success <> True Then
                        ' inform the user that something went wrong
                        strMsg = lh.LastErrorText
                        ' write the message to the app log and display it
                        Licensing_Failure_Message(strMsg, strAppInfo, applog)
                        ' The new response has already been stored, so the next start reads it
                        ' even though this run stops here.
                        Exit Sub
                    End If

                    ' re-read the license disabled flag on the usage logging object
                    blnDisabled = ul.LicenseDisabled

                End If

            End If

            ' The stop decision rests on the usage logging result of this run.
            If ul.LicenseDisabled = True Then
                ' the license has been disabled
                strMsg = "The software license for this product has been disabled!"
                ' write the message to the app log and display it
                Licensing_Failure_Message(strMsg, strAppInfo, applog)
                ' exit the program
                Exit Sub
            Else
                ' license is NOT disabled

                ' ########################## End - Check for License

            End If

            ' Both database files must sit beside the executable; a missing one stops startup
            ' before any Excel process is touched.
            TracerState.DatabasePath = System.IO.Path.Combine(AppDirectory, TracerState.LinkTracerDatabaseFile)
            If System.IO.File.Exists(TracerState.DatabasePath) Then
            Else
                strMsg = "Required Component Missing; please re-install software!" & System.Environment.NewLine & "Component: " & TracerState.LinkTracerDatabaseFile
                util.SystemMessage(strMsg, clsLibraryEFT.Utilities.MsgTitle.Critical, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, False, "Can't Start Software")
                Exit Sub
            End If

            TracerState.WorkspacePath = System.IO.Path.Combine(AppDirectory, TracerState.WorkspaceDatabaseFile)
            If System.IO.File.Exists(TracerState.WorkspacePath) Then
            Else
                strMsg = "Required Component Missing; please re-install software!" & System.Environment.NewLine & "Component: " & TracerState.WorkspaceDatabaseFile
                util.SystemMessage(strMsg, clsLibraryEFT.Utilities.MsgTitle.Critical, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, False, "Can't Start Software")
                Exit Sub
            End If

            ' if we got here then the license was successfully validated

            ' now clean up any zombied processes from the previous run
            au = New clsLibraryEFT.AutomationControl
            ' The process IDs to end are read from tblProcessIDs in Workspace.mde, which is why
            ' that file is checked first.
            au.ControlDBPathAndFile = TracerState.WorkspacePath
            au.ControlDBTable = TracerState.ProcessIdTableName
            au.ProcessName = TracerState.ExcelProcessName
            ' Runs before the main window opens, so only Excel processes listed from earlier runs
            ' are ended, not ones this run starts.
            au.KillSavedProcessIDs()
            If Not au.Success Then
                ' A cleanup failure is turned into an exception so the Catch below logs it and
                ' startup stops.
                Throw New Exception(au.LastErrorText)
            End If
            au = Nothing
            ' done with zombie cleanup

            ' ##########################
            ' Begin - Software Processing Begins Here
            ' ##########################

            strMsg = AppName & " begun on machine: " & strCompName & "."
            applog.Write(strMsg, True)
            Console.WriteLine(strMsg)
            LinkTracerUtil.CreateWorkbookTable()
            ' Blocks until the main window closes; the completion entry below is written only
            ' after that.
            Windows.Forms.Application.Run(New frmMain)
            ' ##########################
            ' End - Software Processing Ends Here
            ' ##########################

            ' ##########################
            ' Begin - Closedown
            ' ##########################
            strMsg = AppName & " successfully completed."
            applog.Write(strMsg, True)
            Console.WriteLine(strMsg)

            ' ##########################
            ' End - Closedown
            ' ##########################

        Catch exL As DeployLX.Licensing.v3.NoLicenseException
            ' don't log this error...it was intentional

        Catch ex As Exception
            ' for any unhandled exceptions, log the error
            errlog.LogException(ex, Nothing, False)
            ' and then rethrow the error (windows will create an error dialog)
            Throw ex
        End Try

    End Sub
#End Region

#Region "--- Licensing_Failure_Message() - - - - - - - - - - - - - - - - - - -"
    ''' <summary>
    ''' Shows a licensing failure to the user and, when a log is given, also records it there.
    ''' Nothing or an empty parMSG gets a default heading.
    ''' </summary>
    Private Sub Licensing_Failure_Message(ByVal parMSG As String, ByVal parAppInfo As String, Optional ByVal parAppLog As clsLibraryEFT.AppLog = Nothing)
        Dim util As clsLibraryEFT.Utilities
        Dim strHEAD As String
        Dim strMsg As String

        ' get a Utilities object
        util = New clsLibraryEFT.Utilities

        ' check to see if there is a parMSG to add to the head of the message
        If parMSG Is Nothing OrElse parMSG.Length = 0 Then
            ' no supplemental message
            strHEAD = "Problem validating license!"
        Else
            ' add supplemental message to the head of the message
            strHEAD = parMSG
        End If

        ' Without a log the dialog must not point to a log file, so the log-path lines are left
        ' out.
        If parAppLog Is Nothing Then

            ' inform the user that something went wrong
            strMsg = strHEAD & System.Environment.NewLine _
                & "Re-Install application or Email: " & My.Settings.cfgHelpEmailAddress & " for assistance!" _
                & System.Environment.NewLine _
                & System.Environment.NewLine _
                & "Note: Please include the information below with any correspondance:" _
                & System.Environment.NewLine _
                & System.Environment.NewLine _
                & parAppInfo

            ' display the message to the user
            util.SystemMessage(strMsg, clsLibraryEFT.Utilities.MsgTitle.Critical, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, False, "Licensing Failure Message")

        Else
            ' inform the user that something went wrong
            strMsg = strHEAD & System.Environment.NewLine _
                & "Re-Install application or Email: " & My.Settings.cfgHelpEmailAddress & " for assistance!" _
                & System.Environment.NewLine _
                & System.Environment.NewLine _
                & "Note: Please include the information below with any correspondance:" _
                & System.Environment.NewLine _
                & System.Environment.NewLine _
                & parAppInfo _
                & System.Environment.NewLine _
                & System.Environment.NewLine _
                & "A copy of this message can be found in the log file:" _
                & System.Environment.NewLine _
                & parAppLog.LogPathAndFileName

            ' display the message to the user
            util.SystemMessage(strMsg, clsLibraryEFT.Utilities.MsgTitle.Critical, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, False, "Licensing Failure Message")

            ' write message to log
            strMsg = strHEAD & System.Environment.NewLine _
                & "Re-Install application or Email: " & My.Settings.cfgHelpEmailAddress & " for assistance!" _
                & System.Environment.NewLine _
                & System.Environment.NewLine _
                & "Note: Please include the information below with any correspondance:" _
                & System.Environment.NewLine _
                & System.Environment.NewLine _
                & parAppInfo
            ' The logged copy omits the line pointing to the log file itself; it is written only
            ' after SystemMessage returns.
            parAppLog.Write(strMsg, True)
        End If

    End Sub
#End Region

End Module
