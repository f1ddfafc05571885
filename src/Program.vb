''' <summary>
''' Runs the Loading2 form as the application's message loop until it closes.
''' </summary>
Module Program
    Sub Main()
        Application.Run(New Loading2())
    End Sub
End Module
