''' <summary>
''' Runs Verifier.VerifyLic against a random data folder, writing poly.dll through Manager first and
''' then checking what the verifier kept, rewrote or deleted. Every call goes through Answering, so
''' message boxes shown by the verifier are closed instead of blocking. The cases cover a missing
''' file, a key that does not fit this computer, and demo states set by D1 and D2.
''' </summary>
Public Class VerifierTests
    ''' <summary>
    ''' Each test instance gets a new folder, so poly.dll and osi_c.sys from one test never reach
    ''' another.
    ''' </summary>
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

    ' A demo licence file: no key S2, dates written the way VerifyLic writes them.
    Private Sub SaveDemo(ByVal D1 As String, ByVal D2 As String)
        Call New EMngr.Manager().Save(New EMngr.LicProperty With {.D1 = D1, .D2 = D2, .ProductName = "Prod"}, PolyPath)
    End Sub

    <Fact>
    Public Sub DemoStartsOnceOnThisComputer()
        ' A D1 of "|" with an empty D2 is a demo not yet started. The first run is expected to set
        ' D1 to today plus 30 days and D2 to today, and to leave osi_c.sys behind. With that file
        ' present, a second fresh demo is expected to be refused.
        SaveDemo("|", "")
        Assert.True(VerifyLic())
        Assert.Equal("demo", Verifier.LicMode)
        Assert.True(File.Exists(Path.Combine(DataFolder, "osi_c.sys")))
        Dim saved = New EMngr.Manager().Load(PolyPath)
        Assert.Equal(CStr(DateTime.Today.AddDays(30)), saved.D1)
        Assert.Equal(DateTime.Today.ToShortDateString, saved.D2)

        SaveDemo("|", "")
        Assert.False(VerifyLic())
        Assert.False(File.Exists(PolyPath))
    End Sub

    <Fact>
    Public Sub DemoUnderWayRunsAndRecordsToday()
        SaveDemo(CStr(DateTime.Today.AddDays(10)), DateTime.Today.AddDays(-1).ToShortDateString)
        Assert.True(VerifyLic())
        Assert.Equal("demo", Verifier.LicMode)
        Assert.Equal(DateTime.Today.ToShortDateString, New EMngr.Manager().Load(PolyPath).D2)
    End Sub

    <Theory>
    <InlineData(10, 1)>
    <InlineData(0, 0)>
    Public Sub DemoWithClockSetBackOrOnItsLastDayFails(ByVal daysToD1 As Integer, ByVal daysToD2 As Integer)
        SaveDemo(CStr(DateTime.Today.AddDays(daysToD1)), DateTime.Today.AddDays(daysToD2).ToShortDateString)
        Assert.False(VerifyLic())
        Assert.False(File.Exists(PolyPath))
    End Sub
End Class
