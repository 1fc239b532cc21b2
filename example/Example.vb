' What a product does at its start: it runs only when its licence passes.
' Arguments: the data folder holding poly.dll, then the folder of ActivateWizard.exe.
Module Example
    Sub Main(ByVal args As String())
        Dim verifier As New EMngr.Verifier
        Dim mayRun = verifier.VerifyLic(String.Join(vbLf, args))
        Console.WriteLine("May run: " & mayRun & ", LicMode: " & verifier.LicMode)
    End Sub
End Module
