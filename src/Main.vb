Public Module Program

    ' Opens the project file beside the exe, shows the main form and runs the host window.
    Public Sub Main()
        Host.Open(AppDomain.CurrentDomain.BaseDirectory & "Liuma.xml", GetType(Program).Assembly)
        Host.Window.Show()
        Host.Forms("LiumaMain").Show()
        Application.Run(Host.Window)
    End Sub
End Module
