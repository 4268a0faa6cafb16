' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel, Microsoft.Office.Core),
' which can't be had here: CreateObject("Excel.Application") makes this Application. It opens
' workbook packages (.xlsx, .xlsm, .xltx, .xltm) and reads their external links; an encrypted
' package fails as a wrong password, and any other file (.xls included) as one it can't read.
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Xml

Namespace Global.Microsoft.Office.Core

    Public Enum MsoAutomationSecurity
        msoAutomationSecurityLow = 1
        msoAutomationSecurityByUI = 2
        msoAutomationSecurityForceDisable = 3
    End Enum

End Namespace

Namespace Global.Microsoft.Office.Interop.Excel

    Public Enum XlLinkType
        xlExcelLinks = 1
    End Enum

    <ProgId("Excel.Application")>
    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean = True
        Public Property AutomationSecurity As Microsoft.Office.Core.MsoAutomationSecurity = Microsoft.Office.Core.MsoAutomationSecurity.msoAutomationSecurityLow

        ''' <summary>
        ''' No Excel process stands behind this stand-in, so there is nothing to end.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Private Shared ReadOnly CompoundFileSignature As Byte() = {&HD0, &HCF, &H11, &HE0, &HA1, &HB1, &H1A, &HE1}

        Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Format As Object = Nothing, Optional ByVal Password As Object = Nothing) As Workbook
            If Not File.Exists(Filename) Then
                Throw New COMException("'" & Filename & "' could not be found.")
            End If
            Dim content As Byte() = File.ReadAllBytes(Filename)
            If IsEncryptedPackage(content) Then
                Throw New COMException("The password you supplied is not correct.")
            End If
            Try
                Using package As New ZipArchive(New MemoryStream(content), ZipArchiveMode.Read)
                    Return New Workbook(ReadExternalLinks(package, Path.GetDirectoryName(Path.GetFullPath(Filename))))
                End Using
            Catch ex As InvalidDataException
                Throw New COMException("Excel cannot open the file '" & Path.GetFileName(Filename) & "' because the file format or file extension is not valid.")
            End Try
        End Function

        ''' <summary>
        ''' A protected package is a compound file holding an EncryptedPackage stream.
        ''' </summary>
        Private Shared Function IsEncryptedPackage(ByVal content As Byte()) As Boolean
            If content.Length < CompoundFileSignature.Length Then Return False
            For i As Integer = 0 To CompoundFileSignature.Length - 1
                If content(i) <> CompoundFileSignature(i) Then Return False
            Next
            Return Text.Encoding.Unicode.GetString(content).Contains("EncryptedPackage")
        End Function

        ''' <summary>
        ''' The targets of the externalLinkPath relationships, as full paths.
        ''' </summary>
        Private Shared Function ReadExternalLinks(ByVal package As ZipArchive, ByVal folder As String) As List(Of String)
            Dim links As New List(Of String)
            For Each entry As ZipArchiveEntry In package.Entries
                If Not entry.FullName.StartsWith("xl/externalLinks/_rels/", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim rels As New XmlDocument
                Using stream As Stream = entry.Open()
                    rels.Load(stream)
                End Using
                For Each relationship As XmlElement In rels.GetElementsByTagName("Relationship")
                    If Not relationship.GetAttribute("Type").EndsWith("/externalLinkPath") Then Continue For
                    Dim target As String = relationship.GetAttribute("Target")
                    If target.StartsWith("file:///", StringComparison.OrdinalIgnoreCase) Then
                        target = New Uri(target).LocalPath
                    Else
                        target = Path.GetFullPath(Path.Combine(folder, target.Replace("\"c, Path.DirectorySeparatorChar)))
                    End If
                    links.Add(target)
                Next
            Next
            Return links
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly links As List(Of String)

        Friend Sub New(ByVal externalLinks As List(Of String))
            links = externalLinks
        End Sub

        ''' <summary>
        ''' Nothing without links, else the paths in an array whose lower bound is 1, as Excel gives.
        ''' </summary>
        Public Function LinkSources(Optional ByVal Type As Object = Nothing) As Object
            If links.Count = 0 Then Return Nothing
            Dim sources As Array = Array.CreateInstance(GetType(Object), New Integer() {links.Count}, New Integer() {1})
            For i As Integer = 0 To links.Count - 1
                sources.SetValue(links(i), i + 1)
            Next
            Return sources
        End Function

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        End Sub
    End Class

End Namespace
