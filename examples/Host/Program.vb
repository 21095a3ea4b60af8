' The start: does the Silverlight plug-in's part, creating the application and handing it to the
' stand-in's host loop, which reads mouse input lines and prints the text screen.
Module Program
    Sub Main()
        Silverlight.Host.Run(New Palette.App(), Console.In, Console.Out)
    End Sub
End Module
