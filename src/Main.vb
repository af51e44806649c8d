Public Module Program

    ' Opens the project file beside the exe, shows the main form and runs the host window.
    Public Sub Main()
        OO_00oOO.Open(AppDomain.CurrentDomain.BaseDirectory & "Liuma.xml", GetType(Program).Assembly)
        OO_00oOO.Window.Show()
        OO_00oOO.Forms("LiumaMain").Show()
        Application.Run(OO_00oOO.Window)
    End Sub
End Module
