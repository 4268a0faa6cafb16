Imports clsLibraryEFT

Public Class StartupTests

    <Fact>
    Public Sub J1_StartTrimsOldLogsAndEndsQuietlyAtTheLicenceCheck()
        Dim errorLog As String = New ErrorLog().LogPathAndFileName
        Dim appLog As String = New AppLog().LogPathAndFileName
        File.WriteAllText(errorLog, "yesterday")
        ' Stamped one minute before midnight, so the file counts as written before today.
        File.SetLastWriteTime(errorLog, Date.Today.AddMinutes(-1))
        ' Written now, this log must be left as it is.
        File.WriteAllText(appLog, "today")

        Startup.Main()

        Assert.False(File.Exists(errorLog), "an error log written before today is deleted, and the refusal is not logged")
        Assert.Equal("today", File.ReadAllText(appLog))
        ' The checker that Main leaves behind refuses the licence with NoLicenseException.
        Assert.Throws(Of DeployLX.Licensing.v3.NoLicenseException)(Sub() TracerState.LicenseChecker.Validate())
    End Sub

End Class
