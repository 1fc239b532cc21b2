Imports System.Security.Cryptography
Imports System.Text
Imports System.Management

Public Class Crypto

    ''' <summary>
    ''' Appends the salt to the text, hashes the UTF-8 bytes with SHA-1 and returns the 20-byte
    ''' digest as Base64, which is always 28 characters; VerifyLic keeps only the first 16.
    ''' </summary>
    Public Function Encrypt(ByVal TextToHash As String, ByVal Salt As String) As String
        Dim bytes As Byte()
        Dim byteinput As Byte()
        Dim Sha1 As New SHA1CryptoServiceProvider
        byteinput = Encoding.UTF8.GetBytes(TextToHash & Salt)
        bytes = Sha1.ComputeHash(byteinput)
        ' Releases the provider's resources once the digest has been taken.
        Sha1.Clear()
        Return Convert.ToBase64String(bytes)
    End Function
    ''' <summary>
    ''' Returns the Model of the first disk drive WMI reports with a non-empty model, or an empty
    ''' string when there is none.
    ''' </summary>
    Public Function getDiskModel() As String
        Dim diskModel As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive")
        Dim disk As ManagementObject
        Dim diskID As String = ""
        For Each disk In diskModel.Get()
            If disk("Model") <> "" Then
                diskID = disk("Model").ToString()
                Exit For
            End If
        Next
        getDiskModel = diskID
    End Function

    ''' <summary>
    ''' Uses the same first-non-empty pattern over the operating system's SerialNumber; any
    ''' exception from the WMI query returns the fixed fallback value instead of an empty string.
    ''' </summary>
    Public Function getOSSerial() As String
        Dim oID As String = ""
        Try
            Dim allInfo As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")
            Dim info As ManagementObject
            For Each info In allInfo.Get()
                If info("SerialNumber") <> "" Then
                    oID = info("SerialNumber").ToString()
                    Exit For
                End If
            Next
        Catch ex As Exception
            oID = "999999999012"
        End Try
        getOSSerial = oID
    End Function


    ''' <summary>
    ''' Reads VolumeSerialNumber of logical disk C through a WMI object path; any failure is
    ''' swallowed and leaves the empty string, which VerifyLic takes as its cue to fall back to the
    ''' OS serial.
    ''' </summary>
    Function getHDSerial() As String
        Dim oID As String = ""
        Try
            Dim drive As String = "C"
            Dim dsk As ManagementObject = New ManagementObject(String.Format("Win32_LogicalDisk=""{0}:""", drive))
            oID = dsk("VolumeSerialNumber")
        Catch ex As Exception

        End Try
        getHDSerial = oID
    End Function
    ''' <summary>
    ''' Returns the first non-empty ProcessorId, or an empty string.
    ''' </summary>
    Public Function getProcessorID() As String
        Dim allInfo As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_Processor")
        Dim info As ManagementObject
        Dim pID As String = ""
        For Each info In allInfo.Get()
            If info("ProcessorId") <> "" Then
                pID = info("ProcessorId").ToString()
                Exit For
            End If
        Next
        getProcessorID = pID
    End Function

    ''' <summary>
    ''' Queries only adapters with AdapterTypeId 0; an adapter without a MAC sets "err" but the loop
    ''' goes on, so "err" is returned only when no later adapter has one, and an empty string when
    ''' nothing matches.
    ''' </summary>
    Public Function getMACID() As String
        Dim allInfo As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapter WHERE AdapterTypeId=0")
        Dim info As ManagementObject
        Dim mID As String = ""
        For Each info In allInfo.Get()
            If info("MACAddress") <> "" Then
                mID = info("MACAddress").ToString()
                Exit For
            Else
                mID = "err"
            End If
        Next
        getMACID = mID
    End Function
End Class
