' A stand-in for the product's Activation Wizard, the program that activates a licence.
' It says that it was started and that activation is not available here; it never writes
' or changes a licence file and computes no key.
Module ActivateWizard
    Function Main(ByVal args As String()) As Integer
        Console.WriteLine("Activation Wizard started for " & String.Join(" ", args) & ": activation is not available here.")
        Return 1
    End Function
End Module
