Imports System.Diagnostics

Public Class Verifier
    ''' <summary>
    ''' Set to "demo" or "ok" when VerifyLic succeeds; failure paths leave it unchanged.
    ''' </summary>
    Public LicMode As String = ""
    ''' <summary>
    ''' Path of poly.dll inside the license folder; VerifyLic sets it on each call.
    ''' </summary>
    Public PolyPath As String = ""
    ''' <summary>
    ''' LicPath may hold two lines split by a line feed, the license folder and the folder of
    ''' ActivateWizard.exe; with one line the wizard is taken from the current directory. Returns
    ''' True only for a running demo or a matching license; most failures delete poly.dll and start
    ''' the wizard with the license folder as argument.
    ''' </summary>
    Public Function VerifyLic(ByVal LicPath As String) As Boolean
        Dim Manager As New Manager
        Dim Crypto As New Crypto
        Dim folders = LicPath.Split(vbLf)
        Dim fullPath As String = ""
        Dim ExeName As String = ""
        Dim test As String = ""
        Dim proc As ProcessStartInfo
        If folders.Length = 2 Then
            ExeName = IO.Path.Combine(folders(1), "ActivateWizard.exe")
            fullPath = folders(0)
            PolyPath = IO.Path.Combine(folders(0), "poly.dll")
        Else
            ExeName = IO.Path.Combine(Environment.CurrentDirectory, "ActivateWizard.exe")
            fullPath = folders(0)
            PolyPath = IO.Path.Combine(folders(0), "poly.dll")
        End If
        proc = New ProcessStartInfo()
        proc.FileName = ExeName
        proc.Arguments = fullPath

        Dim LicProperty As LicProperty

        Dim someFile As New IO.FileInfo(PolyPath)
        ' With no license file at all, the user is told the demo has ended and the wizard is
        ' started.
        If Not someFile.Exists Then
            MsgBox("Your demo time has expired! Please contact Fabrikam or your sales representative for assistance at (555) 555-0100. If you have a valid license you may try using the Activation Wizard.", MsgBoxStyle.DefaultButton1, "ESSI")
            Process.Start(proc)
            Return False
        End If
        LicProperty = Manager.Load(PolyPath)
        Dim myDays As Integer
        ' An empty S2 means no license code is stored, so the demo rules apply.
        If LicProperty.S2 = "" Then
            ' D1 of "|" marks a demo not yet started; the osi_c.sys marker in the license folder
            ' is created on that first start, and if it already exists the record is refused and
            ' deleted.
            If LicProperty.D1 = "|" Then
                Dim tFile As New IO.FileInfo(IO.Path.Combine(folders(0), "osi_c.sys"))
                If Not tFile.Exists Then
                    CreateDMfile(IO.Path.Combine(folders(0), "osi_c.sys"))
                Else
                    MsgBox("Your demo time has expired! Please contact Fabrikam or your sales representative for assistance at (555) 555-0100.", MsgBoxStyle.DefaultButton1, "ESSI")
                    someFile.Delete()
                    Process.Start(proc)
                    Return False
                End If
                ' Starts a 30-day demo: D1 is today plus 30 days and D2 is today, so a first run
                ' gives myDays = 30.
                LicProperty.D1 = CStr(DateTime.Today.AddDays(30))
                LicProperty.D2 = DateTime.Today.ToShortDateString
                Manager.Save(LicProperty, PolyPath)
                myDays = CInt(DateDiff(DateInterval.Day, CDate(DateTime.Today.ToShortDateString), CDate(LicProperty.D1)))
                LicMode = "demo"
            Else
                ' In a running demo, a date before D2 (the last run) or after D1 (the end) is
                ' treated as clock tampering: the license file is deleted and no wizard is
                ' started.
                Dim Nowdate As Date = DateTime.Today.ToShortDateString
                If Nowdate < LicProperty.D2 Then
                    MsgBox("Clock tampering detected. This is not allowed! This application will no longer function until activated with a valid license.", MsgBoxStyle.Critical, "ESSI")
                    someFile.Delete()
                    Return False
                ElseIf Nowdate > LicProperty.D1 Then
                    MsgBox("Clock tampering detected. This is not allowed! This application will no longer function until activated with a valid license.", MsgBoxStyle.Critical, "ESSI")
                    someFile.Delete()
                    Return False
                End If
                ' Days left are D1 minus today; 0 or fewer ends the demo, otherwise D2 moves to
                ' today so a later run can see the clock set back.
                myDays = CInt(DateDiff(DateInterval.Day, CDate(DateTime.Today.ToShortDateString), CDate(LicProperty.D1)))
                If myDays <= 0 Then
                    MsgBox("Your demo time has expired! Please contact Fabrikam or your sales representative for assistance at (555) 555-0100", MsgBoxStyle.DefaultButton1, "ESSI")
                    someFile.Delete()
                    Process.Start(proc)
                    Return False
                End If
                LicProperty.D2 = DateTime.Today.ToShortDateString
                Manager.Save(LicProperty, PolyPath)
                LicMode = "demo"
            End If
        Else
            ' The machine key is the trimmed serial of volume C, or the OS serial from its 11th
            ' character onward when that is empty.
            Dim ComputerID As String
            ComputerID = Trim(Crypto.getHDSerial())
            If ComputerID = "" Then
                ComputerID = Mid(Crypto.getOSSerial, 11)
            End If
            ' Both codes come from the key plus ProductName with different salts: the first 16
            ' Base64 characters, upper-cased, with "/" as Z and "+" as P; for example
            ' "ab/c+dEf01234567..." becomes "ABZCPDEF01234567".
            Dim HashCode1 = Crypto.Encrypt(ComputerID & LicProperty.ProductName, "<LICENSE_SALT>")
            HashCode1 = Left(HashCode1, 16)
            HashCode1 = HashCode1.ToUpper
            HashCode1 = HashCode1.Replace("/", "Z")
            HashCode1 = HashCode1.Replace("\", "A")
            HashCode1 = HashCode1.Replace("+", "P")
            Dim HashCode2 As String = Crypto.Encrypt(ComputerID & LicProperty.ProductName, "<TEMP_LICENSE_SALT>")
            HashCode2 = Left(HashCode2, 16)
            HashCode2 = HashCode2.ToUpper
            HashCode2 = HashCode2.Replace("/", "Z")
            HashCode2 = HashCode2.Replace("\", "A")
            HashCode2 = HashCode2.Replace("+", "P")

            test = LicProperty.S2

            ' S2 equal to the first code is a permanent license and equal to the second a
            ' temporary one; any other value deletes poly.dll and starts the wizard.
            Select Case test
                Case HashCode1
                    LicMode = "ok"
                    GoTo licensedLbl
                Case HashCode2
                    ' A temporary license must carry D2; when it is empty the record is treated as
                    ' tampered and deleted.
                    If LicProperty.D2 = "" Then
                        MsgBox("License tampering detected. This is not allowed! This application will no longer function until activated with a valid license.", MsgBoxStyle.Critical, "ESSI")
                        someFile.Delete()
                        Return False
                    Else
                        Dim srectime As Date
                        ' For a temporary license D1 holds the expiry as letters, which
                        ' DecryptDate turns back into a slash-separated date.
                        srectime = CDate(DecryptDate((LicProperty.D1)))
                        Dim Nowtime As String = srectime
                        ' The decoded expiry is the upper bound and D2 the lower; on a mismatch
                        ' this path returns False without deleting the file.
                        If CheckDateTampering(Nowtime, LicProperty.D2) <> "ok" Then
                            MsgBox("Clock tampering detected. This is not allowed! This application will no longer function until activated with a valid license.", MsgBoxStyle.Critical, "ESSI")
                            Return False
                        End If

                        ' Days are counted from Now to the expiry; at 90 or fewer a warning shows,
                        ' and at 0 or fewer the license also expires, so both messages appear.
                        myDays = CInt(DateDiff(DateInterval.Day, Now(), srectime))
                        If myDays <= 90 Then
                            MsgBox("You have " & myDays & " days left for the temporary license. Please contact your Fabrikam salesman to make it permanent. (555)555-0100", MsgBoxStyle.DefaultButton1, "ESSI")
                        End If
                        If myDays <= 0 Then
                            MsgBox("Your temporary license has expired! Please contact Fabrikam or your sales representative for assistance at (555) 555-0100", MsgBoxStyle.DefaultButton1, "ESSI")
                            someFile.Delete()
                            Process.Start(proc)
                            Return False
                        End If
                        LicMode = "ok"
                        GoTo licensedLbl
                    End If
                Case Else
                    MsgBox("Application is not licensed on this computer. Please contact Fabrikam for assistance at (555)555-0100.", MsgBoxStyle.Information, "No Validate License Found!")
                    Kill(PolyPath)
                    Process.Start(proc)
                    Return False
            End Select

        End If
' Reached by both licensed cases, and by falling through once a demo run passes.
licensedLbl:
        Return True
    End Function
    ''' <summary>
    ''' Returns "ok" unless today is before D2 or after D1, and "WeGotTamper" otherwise; each
    ''' comparison converts the string to a date through VB's late conversion.
    ''' </summary>
    Private Function CheckDateTampering(ByVal D1 As String, ByVal D2 As String) As String
        Dim test As String = "ok"
        Dim Nowdate As Date = DateTime.Today.ToShortDateString
        If Nowdate < D2 Then
            'Cannot be earlier than last date.
            test = "WeGotTamper"

        End If
        If Nowdate > D1 Then
            'Cannot pass validate date.
            test = "WeGotTamper"
        End If
        Return test
    End Function
    ''' <summary>
    ''' Writes the text "dm" to the given path, creating or overwriting the file.
    ''' </summary>
    Public Sub CreateDMfile(ByVal sPath As String)
        Dim sw As System.IO.StreamWriter
        sw = New System.IO.StreamWriter(sPath)
        sw.Write("dm")
        sw.Close()
    End Sub
    ''' <summary>
    ''' Maps the letters A to J to the digits 0 to 9 and drops any other character.
    ''' </summary>
    Private Function DecryptDate(ByVal Thedate As String) As String
        Dim letter(9) As String, res As String = ""
        letter(0) = "A"
        letter(1) = "B"
        letter(2) = "C"
        letter(3) = "D"
        letter(4) = "E"
        letter(5) = "F"
        letter(6) = "G"
        letter(7) = "H"
        letter(8) = "I"
        letter(9) = "J"
        For n As Integer = 1 To Len(Thedate)
            Dim tmpc As String = Mid(Thedate, n, 1)
            Select Case tmpc
                Case "A"
                    res = res & "0"
                Case "B"
                    res = res & "1"
                Case "C"
                    res = res & "2"
                Case "D"
                    res = res & "3"
                Case "E"
                    res = res & "4"
                Case "F"
                    res = res & "5"
                Case "G"
                    res = res & "6"
                Case "H"
                    res = res & "7"
                Case "I"
                    res = res & "8"
                Case "J"
                    res = res & "9"

            End Select
        Next

        ' Inserts slashes by digit count: "123456" gives "1/2/3456", "1234567" gives "1/23/4567"
        ' and "12345678" gives "12/34/5678"; any other length is returned as bare digits.
        Select Case Len(res)
            Case 6
                res = Mid(res, 1, 1) & "/" & Mid(res, 2, 1) & "/" & Mid(res, 3, 4)
            Case 7
                res = Mid(res, 1, 1) & "/" & Mid(res, 2, 2) & "/" & Mid(res, 4, 4)
            Case 8
                res = Mid(res, 1, 2) & "/" & Mid(res, 3, 2) & "/" & Mid(res, 5, 4)
        End Select
        Return res
    End Function

End Class
