''' <summary>
''' Round-trips licence data through Manager.Save and Manager.Load, and checks that Load turns an
''' older clsSettings file into the clsLicProperty format while giving Nothing for a file that is
''' not XML.
''' </summary>
Public Class ManagerTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own temp file.
    ''' </summary>
    Private ReadOnly FileName As String = Path.GetTempFileName()

    <Fact>
    Public Sub SaveThenLoadGivesBackEveryField()
        Dim lic As New EMngr.LicProperty With {.S1 = "s1", .S2 = "s2", .S3 = "s3", .ProductName = "Prod",
            .D1 = "1/15/2027", .D2 = "12/15/2026", .ServerAddr = "localhost"}
        Dim m As New EMngr.Manager
        m.Save(lic, FileName)
        Dim back = m.Load(FileName)
        Assert.Equal({"s1", "s2", "s3", "Prod", "1/15/2027", "12/15/2026", "localhost"},
                     {back.S1, back.S2, back.S3, back.ProductName, back.D1, back.D2, back.ServerAddr})
    End Sub

    <Fact>
    Public Sub LoadRewritesOldFormatAndRefusesOtherFiles()
        File.WriteAllText(FileName, "<?xml version=""1.0""?><clsSettings><S1>old</S1><ProductName>Prod</ProductName></clsSettings>")
        Dim back = New EMngr.Manager().Load(FileName)
        Assert.Equal("old", back.S1)
        Assert.Equal("Prod", back.ProductName)
        Assert.Contains("<clsLicProperty>", File.ReadAllText(FileName))

        File.WriteAllText(FileName, "not a licence")
        Assert.Null(New EMngr.Manager().Load(FileName))
    End Sub
End Class
