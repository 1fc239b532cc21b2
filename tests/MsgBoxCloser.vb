' MsgBox blocks until it is answered: runs a job and closes each box it shows from a background thread.
Module MsgBoxCloser
    Function Answering(Of T)(ByVal job As Func(Of T)) As T
        Dim done = False
        Dim closer As New Thread(Sub()
                                     While Not done
                                         Try
                                             For Each box As Form In Application.OpenForms
                                                 box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
                                             Next
                                         Catch ex As Exception
                                         End Try
                                         Thread.Sleep(100)
                                     End While
                                 End Sub) With {.IsBackground = True}
        closer.Start()
        Try
            Return job()
        Finally
            done = True
        End Try
    End Function
End Module
