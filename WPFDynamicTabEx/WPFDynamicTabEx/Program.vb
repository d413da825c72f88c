''' <summary>
''' The start: the C# part's App is the application, and its StartupUri opens this part's
''' MainWindow, as this assembly is the entry assembly.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        App.Main()
    End Sub
End Module
