' One class for all of Crypto: the WMI repository named by WMI_REPOSITORY is process-wide.
Public Class CryptoTests
    Private ReadOnly Crypto As New EMngr.Crypto

    ''' <summary>
    ''' Each call writes a fresh temp file and repoints WMI_REPOSITORY at it. The stub reloads that
    ''' file on every query, so the latest call decides what all later getters see.
    ''' </summary>
    Private Sub UseRepository(ByVal instances As String)
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, "<wmi>" & instances & "</wmi>")
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", file)
    End Sub

    <Fact>
    Public Sub EncryptIsBase64OfSha1OfTextAndSalt()
        ' SHA-1("abc") = a9993e36 4706816a ba3e2571 7850c26c 9cd0d89d
        Assert.Equal("qZk+NkcGgWq6PiVxeFDCbJzQ2J0=", Crypto.Encrypt("ab", "c"))
        ' Changing only the salt changes the result, so the salt is part of the hashed input.
        Assert.NotEqual(Crypto.Encrypt("abc", ""), Crypto.Encrypt("abc", "x"))
    End Sub

    <Fact>
    Public Sub GettersReadThisComputersIdentity()
        ' Each getter faces a decoy listed first: an empty model before "Disk B", D: before C:,
        ' and adapter type 9 before type 0. The asserts expect the non-empty model, the C: volume
        ' and the type-0 adapter.
        UseRepository("<Win32_DiskDrive Model=""""/><Win32_DiskDrive Model=""Disk B""/>" &
                      "<Win32_OperatingSystem SerialNumber=""00330-80000-00000-AA123""/>" &
                      "<Win32_LogicalDisk DeviceID=""D:"" VolumeSerialNumber=""11111111""/>" &
                      "<Win32_LogicalDisk DeviceID=""C:"" VolumeSerialNumber=""4A1F09C2""/>" &
                      "<Win32_Processor ProcessorId=""BFEBFBFF000906EA""/>" &
                      "<Win32_NetworkAdapter AdapterTypeId=""9"" MACAddress=""00:00:00:00:00:01""/>" &
                      "<Win32_NetworkAdapter AdapterTypeId=""0"" MACAddress=""00:1A:2B:3C:4D:5E""/>")
        Assert.Equal("Disk B", Crypto.getDiskModel())
        Assert.Equal("00330-80000-00000-AA123", Crypto.getOSSerial())
        Assert.Equal("4A1F09C2", Crypto.getHDSerial())
        Assert.Equal("BFEBFBFF000906EA", Crypto.getProcessorID())
        Assert.Equal("00:1A:2B:3C:4D:5E", Crypto.getMACID())
    End Sub

    <Fact>
    Public Sub MacIdIsErrWhenTheEthernetAdapterHasNoAddress()
        UseRepository("<Win32_NetworkAdapter AdapterTypeId=""0""/>")
        ' The type-0 adapter exists but has no MACAddress, and getMACID is expected to return
        ' "err" instead of throwing.
        Assert.Equal("err", Crypto.getMACID())
    End Sub

    <Fact>
    Public Sub SerialsFallBackWithoutRepository()
        ' With no variable, the stub's XDocument.Load fails, and the getters are expected to
        ' return their fallbacks instead of throwing.
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", Nothing)
        Assert.Equal("999999999012", Crypto.getOSSerial())
        Assert.Equal("", Crypto.getHDSerial())
    End Sub
End Class
