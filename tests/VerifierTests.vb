Public Class VerifierTests
    Private ReadOnly DataFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly PolyPath As String = Path.Combine(DataFolder, "poly.dll")
    Private ReadOnly Verifier As New EMngr.Verifier

    ' The data folder, then the folder of ActivateWizard.exe (the test output folder), as a product passes them.
    Private Function VerifyLic() As Boolean
        Return Answering(Function() Verifier.VerifyLic(DataFolder & vbLf & AppDomain.CurrentDomain.BaseDirectory))
    End Function

    <Fact>
    Public Sub NoLicenceFileFails()
        Assert.False(VerifyLic())
    End Sub

    <Fact>
    Public Sub KeyForAnotherComputerFailsAndDeletesTheLicence()
        Call New EMngr.Manager().Save(New EMngr.LicProperty With {.S2 = "NOT-A-KEY", .ProductName = "Prod"}, PolyPath)
        Assert.False(VerifyLic())
        Assert.False(File.Exists(PolyPath))
    End Sub
End Class
