Imports System.IO

Public Class Manager
    ''' <summary>
    ''' FileMode.Create truncates any existing file, so the whole record is rewritten on each save.
    ''' </summary>
    Public Sub Save(ByVal Settings As LicProperty, ByVal fileName As String)
        Dim writer As Xml.Serialization.XmlSerializer
        Dim file As Stream
        writer = New Xml.Serialization.XmlSerializer(GetType(LicProperty))
        file = System.IO.File.Open(fileName, FileMode.Create, FileAccess.Write)
        writer.Serialize(file, Settings)
        file.Close()
    End Sub

    ''' <summary>
    ''' Converts a file whose XML uses the name Settings in place before deserializing; any failure,
    ''' including a missing file, returns Nothing instead of throwing.
    ''' </summary>
    Public Function Load(ByVal fileName As String) As LicProperty
        Dim reader As Xml.Serialization.XmlSerializer
        Dim file As Stream
        Try
            If NewLicVersion(fileName) = False Then
                Change2New(fileName)
            End If
            reader = New Xml.Serialization.XmlSerializer(GetType(LicProperty))
            file = System.IO.File.Open(fileName, FileMode.Open, FileAccess.Read)
            Dim Settings As LicProperty = CType(reader.Deserialize(file), LicProperty)
            file.Close()
            Return Settings

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the file in chunks of 1025 bytes (buffer(1024) has indexes 0 to 1024) and stops at the
    ''' first chunk naming either Settings or LicProperty; it returns True only for LicProperty, and
    ''' False when neither appears.
    ''' </summary>
    Private Function NewLicVersion(ByVal filename As String) As Boolean
        Dim fs As FileStream = File.Open(filename, FileMode.Open, FileAccess.Read)
        Dim buffer(1024) As Byte
        Dim bytesRead As Int32
        Dim utf8 As System.Text.UTF8Encoding = New System.Text.UTF8Encoding(True)
        Dim contents As String
        Dim hit As Boolean
        bytesRead = fs.Read(buffer, 0, buffer.Length)

        While (bytesRead > 0)
            contents = utf8.GetString(buffer)
            ' Settings is tested first, so a chunk holding both names counts as the old format.
            If contents.Contains("Settings") Then
                hit = False
                Exit While
            ElseIf contents.Contains("LicProperty") Then
                hit = True
                Exit While
            End If
            bytesRead = fs.Read(buffer, 0, buffer.Length)

        End While
        fs.Close()
        Return hit
    End Function
    ''' <summary>
    ''' Rewrites the whole file with every Settings replaced by LicProperty, reading and writing
    ''' through one shared stream.
    ''' </summary>
    Private Sub Change2New(ByVal filename As String)
        Dim ts As New FileStream(filename, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
        Dim writer As New System.IO.StreamWriter(ts)
        Dim reader As New System.IO.StreamReader(ts)
        Dim allText As String = reader.ReadToEnd()
        allText = allText.Replace("Settings", "LicProperty")
        ' Rewinds and sets the length so the new text is written from the start over a file sized
        ' to it.
        ts.Position = 0
        ts.SetLength(allText.Length)
        writer.Write(allText)
        writer.Flush()
        writer.Close()
        ts.Close()
    End Sub
End Class
