' Stand-in for the maker's clsLibraryEFT helper library, which can't be had here: small working
' replacements written from their callers. UsageLogging stands for a licence web service and always
' refuses.
Imports System.Data.OleDb
Imports System.Threading
Imports Microsoft.Win32

Namespace clsLibraryEFT

    Public Class ErrorLog
        Public ReadOnly Property LogPathAndFileName As String
            Get
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")
            End Get
        End Property

        Public Sub LogException(ByVal ex As Exception, ByVal extraInfo As Object, ByVal displayError As Boolean)
            Dim text As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & ex.ToString()
            If extraInfo IsNot Nothing Then text &= Environment.NewLine & extraInfo.ToString()
            File.AppendAllText(LogPathAndFileName, text & Environment.NewLine)
            If displayError Then MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Class

    Public Class AppLog
        Public ReadOnly Property LogPathAndFileName As String
            Get
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AppLog.txt")
            End Get
        End Property

        Public Sub Write(ByVal text As String, ByVal withTimeStamp As Boolean)
            If withTimeStamp Then text = Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text
            File.AppendAllText(LogPathAndFileName, text & Environment.NewLine)
        End Sub
    End Class

    Public Class Utilities
        Public Enum MsgTitle
            Critical
            Question
            Info
            Exclamation
            [Error]
        End Enum

        Public Function SystemMessage(ByVal text As String, ByVal title As MsgTitle, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton, ByVal logMessage As Boolean, ByVal caption As String) As DialogResult
            Dim heading As String = title.ToString()
            If caption.Length > 0 Then heading &= " - " & caption
            If logMessage Then Call New AppLog().Write(text, True)
            Return MessageBox.Show(text, heading, buttons, icon, defaultButton)
        End Function

        Public Function DriveIsLocal(ByVal folder As String) As Boolean
            Return New DriveInfo(Path.GetPathRoot(folder)).DriveType = DriveType.Fixed
        End Function

        ''' <summary>
        ''' True when a process of one of the names (with or without ".exe", any case) runs.
        ''' </summary>
        Public Function OwnerProcessIsRunning(ByVal processNames As String(), ByVal userName As String) As Boolean
            For Each name As String In processNames
                If Process.GetProcessesByName(Path.GetFileNameWithoutExtension(name)).Length > 0 Then Return True
            Next
            Return False
        End Function

        Public Sub LastChanceErrorHandlerForm(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
            Call New ErrorLog().LogException(e.Exception, sender, False)
            SystemMessage(e.Exception.Message, MsgTitle.Error, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, False, "Unexpected Error")
        End Sub
    End Class

    ''' <summary>
    ''' The usage web service can disable a licence; it can't be reached from here, so this stand-in
    ''' always answers that the licence is disabled.
    ''' </summary>
    Public Class UsageLogging
        Public Const DisabledResponse As String = "<~DISABLED~>"

        Public Property CustomerID As String
        Public Property ProductID As String
        Public Property CopyID As String
        Public Property MiscInfo As String
        Public Property Success As Boolean
        Public Property WebsiteResponded As Boolean
        Public Property WebSiteResponse As String = ""
        Public Property LicenseDisabled As Boolean

        Public Sub Log_Product_Usage()
            Success = True
            WebsiteResponded = True
            WebSiteResponse = DisabledResponse
            LicenseDisabled = True
        End Sub
    End Class

    ''' <summary>
    ''' Keeps the usage service's last response under HKCU\Software\WorkbookLinkTracer.
    ''' </summary>
    Public Class LicensingHelper
        Private Const KeyName As String = "Software\WorkbookLinkTracer"
        Private Const ValueName As String = "LastWebResponse"

        Public Property Success As Boolean
        Public Property LastErrorText As String = ""

        Public Function ReadLastWebResponse() As String
            Try
                Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyName, False)
                    Success = True
                    If key Is Nothing Then Return ""
                    Return CStr(key.GetValue(ValueName, ""))
                End Using
            Catch ex As Exception
                Success = False
                LastErrorText = "Can't read the last web response: " & ex.Message
                Return ""
            End Try
        End Function

        Public Sub WriteLastWebResponse(ByVal response As String)
            Try
                Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyName)
                    key.SetValue(ValueName, response)
                End Using
                Success = True
            Catch ex As Exception
                Success = False
                LastErrorText = "Can't save the last web response: " & ex.Message
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Keeps the ids of automation processes (Excel) in a table of the control database, so that
    ''' those left hanging by a run can be ended later.
    ''' </summary>
    Public Class AutomationControl
        Public Property ControlDBPathAndFile As String
        Public Property ControlDBTable As String
        Public Property ProcessName As String
        Public Property Success As Boolean
        Public Property LastErrorText As String = ""

        ''' <summary>
        ''' Ends each saved process that still runs under ProcessName, then empties the table.
        ''' </summary>
        Public Sub KillSavedProcessIDs()
            Dim ids As New List(Of Integer)
            Try
                RunCommand("SELECT [ProcessID] FROM [" & ControlDBTable & "]", Nothing, ids)
                For Each id As Integer In ids
                    Try
                        Dim running As Process = Process.GetProcessById(id)
                        If String.Equals(running.ProcessName, ProcessName, StringComparison.OrdinalIgnoreCase) Then running.Kill()
                    Catch ex As ArgumentException
                        ' no longer running
                    End Try
                Next
                RunCommand("DELETE FROM [" & ControlDBTable & "]", Nothing, Nothing)
                Success = True
            Catch ex As Exception
                Success = False
                LastErrorText = "Can't end the saved processes: " & ex.Message
            End Try
        End Sub

        Public Sub SaveProcessID(ByVal processID As Integer)
            Try
                RunCommand("INSERT INTO [" & ControlDBTable & "] ([ProcessID]) VALUES(?)", processID, Nothing)
                Success = True
            Catch ex As Exception
                Success = False
                LastErrorText = "Can't save the process id: " & ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Runs one statement on the control database; a query's ids go into results.
        ''' </summary>
        Private Sub RunCommand(ByVal sql As String, ByVal processID As Object, ByVal results As List(Of Integer))
            Dim con As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ControlDBPathAndFile & ";")
            Dim cmd As New OleDbCommand()
            Try
                con.Open()
                cmd.Connection = con
                cmd.CommandText = sql
                If processID IsNot Nothing Then cmd.Parameters.AddWithValue("ProcessID", processID)
                If results Is Nothing Then
                    cmd.ExecuteNonQuery()
                Else
                    Dim reader As OleDbDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        results.Add(CInt(reader("ProcessID")))
                    End While
                    reader.Close()
                End If
            Finally
                cmd.Dispose()
                con.Close()
                con.Dispose()
            End Try
        End Sub
    End Class

End Namespace
