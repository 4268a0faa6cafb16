Imports System.ComponentModel
Imports DeployLX.Licensing.v3

''' <summary>
''' The attribute names SecureLicenseManager as this type's license provider; the Validate calls
''' below hand this instance and type to it.
''' </summary>
<LicenseProvider(GetType(SecureLicenseManager))> _
Public Class DeployLXLicenseCheck
    Friend Username As String = ""
    Friend SerialNumber As String = ""
    Friend License As SecureLicense
    Friend LicenseFilePath As String
    ''' <summary>
    ''' License is only assigned in Validate, so call Validate before this, IsTrial or
    ''' DeleteLicenseFile.
    ''' </summary>
    Public Sub ClearSerialNumber()
        License.ClearSerialNumbersAndActivationData(True)
    End Sub


    Public ReadOnly Property IsTrial() As Boolean
        Get
            Return License.IsTrial
        End Get
    End Property

    Public Property SpecificLicenseFile() As String
        Get
            Return LicenseFilePath
        End Get
        Set(ByVal value As String)
            LicenseFilePath = value
        End Set
    End Property


    ''' <summary>
    ''' A non-empty path to an existing file overrides the default lookup; Nothing, an empty path or
    ''' a missing file all fall back to the launcher's license for this type.
    ''' </summary>
    Public Sub Validate()
        Dim rInfo As New LicenseValidationRequestInfo
        Dim licFile As New LicenseFile

        If LicenseFilePath IsNot Nothing Then
            ' if a specific license file was sent to the class, use that file instead of the file in the default location
            If LicenseFilePath.Length > 0 AndAlso System.IO.File.Exists(LicenseFilePath) Then
                ' if a specific file was passed in
                ' just use that file
                licFile.Load(LicenseFilePath)
                rInfo.LicenseFile = licFile
                License = SecureLicenseManager.Validate(Me, Nothing, rInfo)
            Else
                ' the client license class should use the license file that is being used by the launcher
                License = SecureLicenseManager.Validate(Me, GetType(DeployLXLicenseCheck), Nothing)
            End If
        Else
            ' the client license class should use the license file that is being used by the launcher
            License = SecureLicenseManager.Validate(Me, GetType(DeployLXLicenseCheck), Nothing)
        End If


        ' When the license is not unlocked, Username and SerialNumber keep their empty-string
        ' defaults.
        If License.IsUnlocked Then
            Username = License.Username
            SerialNumber = License.SerialNumber
        Else
        End If

    End Sub

    Public Sub DeleteLicenseFile()
        ' this command permanently deletes the 
        ' current license file (use with caution)
        License.LicenseFile.Delete(True, True)
    End Sub


    Public ReadOnly Property GetSerialNumber() As String
        Get
            ' track the actual specific serial number
            Return SerialNumber
        End Get
    End Property

    Public ReadOnly Property GetUsername() As String
        Get
            ' track the actual specific username
            Return Username
        End Get
    End Property

End Class
