' Starts the program on a copy of its project file and answers its dialogs as a person would.
Public Class Harness
    Implements IDisposable

    Protected Folder As String = Path.Combine(Path.GetTempPath(), "liuma-" & Guid.NewGuid().ToString("N"))

    ' Opens the project as the start does: the host window, then LiumaMain.
    Protected Function Start() As Foxtable.WinForm.Form
        Directory.CreateDirectory(Folder)
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(UserCode).Assembly.Location), "Liuma.xml"), Path.Combine(Folder, "Liuma.xml"))
        OO_00oOO.Open(Path.Combine(Folder, "Liuma.xml"), GetType(UserCode).Assembly)
        OO_00oOO.Window.Show()
        OO_00oOO.Forms("LiumaMain").Show()
        Application.DoEvents()
        Return OO_00oOO.Forms("LiumaMain")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Directory.Delete(Folder, True)
    End Sub
End Class
