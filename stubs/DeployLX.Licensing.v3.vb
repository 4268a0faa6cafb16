' Stand-in for the DeployLX.Licensing.v3 licence library, which can't be had here. It always
' refuses: Validate throws NoLicenseException, whatever file, key, setting or date it is given.
' Tests that stand behind the licence check make a SecureLicense themselves.
Namespace DeployLX.Licensing.v3

    Public Class NoLicenseException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class LicenseFile
        Public Property Path As String

        Public Sub Load(ByVal fileName As String)
            Path = fileName
        End Sub

        Public Sub Delete(ByVal deleteFile As Boolean, ByVal clearCache As Boolean)
            If deleteFile AndAlso Path IsNot Nothing AndAlso File.Exists(Path) Then File.Delete(Path)
        End Sub
    End Class

    Public Class LicenseValidationRequestInfo
        Public Property LicenseFile As LicenseFile
    End Class

    Public Class SecureLicense
        Public Property IsTrial As Boolean
        Public Property IsUnlocked As Boolean
        Public Property Username As String = ""
        Public Property SerialNumber As String = ""
        Public Property LicenseFile As New LicenseFile

        Public Sub ClearSerialNumbersAndActivationData(ByVal clearAll As Boolean)
            SerialNumber = ""
            IsUnlocked = False
        End Sub
    End Class

    Public NotInheritable Class SecureLicenseManager
        Public Shared Function Validate(ByVal instance As Object, ByVal type As Type, ByVal info As LicenseValidationRequestInfo) As SecureLicense
            Throw New NoLicenseException("No valid license was found for " & If(type Is Nothing, instance.GetType(), type).FullName & ".")
        End Function
    End Class

End Namespace
