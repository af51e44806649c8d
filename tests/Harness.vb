' Starts the program on a copy of its project file and answers its dialogs as a person would.
Public Class Harness
    Implements IDisposable

    Protected Folder As String = Path.Combine(Path.GetTempPath(), "liuma-" & Guid.NewGuid().ToString("N")) & "/"
    Private ReadOnly Steps As New Queue(Of Object)
    Private ReadOnly Ticker As New Timer With {.Interval = 50}
    Private Handled As Form, Failed As Exception

    Public Sub New()
        Directory.CreateDirectory(Folder & "bin")
        File.Copy(Path.GetDirectoryName(GetType(UserCode).Assembly.Location) & "/Liuma.xml", Folder & "Liuma.xml")
        ' The system's opener, which notes what it was asked to open.
        File.WriteAllText(Folder & "bin/xdg-open", "#!/bin/sh" & vbLf & "echo ""$1"" >> " & Folder & "opened" & vbLf)
        Shell("chmod +x " & Folder & "bin/xdg-open", AppWinStyle.Hide, True)
        Environment.SetEnvironmentVariable("PATH", Folder & "bin:" & Environment.GetEnvironmentVariable("PATH"))
        AddHandler Ticker.Tick, AddressOf Tick
    End Sub

    ' Opens the project as the start does: the host window, then LiumaMain.
    Protected Function Start() As Foxtable.WinForm.Form
        Host.Open(Folder & "Liuma.xml", GetType(UserCode).Assembly)
        Host.Window.Show()
        Return Show("LiumaMain")
    End Function

    Protected Function Show(ByVal name As String) As Foxtable.WinForm.Form
        Host.Forms(name).Show()
        Application.DoEvents()
        Return Host.Forms(name)
    End Function

    Protected Sub Click(ByVal form As Foxtable.WinForm.Form, ByVal name As String, Optional ByVal strip As String = "mnuStripLeft")
        If form.Controls(name) Is Nothing Then form.Strips(strip).Items(name).PerformClick() Else form.Controls(name).PerformClick()
        Application.DoEvents()
    End Sub

    ' Raises an event that has no PerformClick (a label's click, a hover) through its On method.
    Protected Sub Raise(ByVal c As Control, ByVal method As String)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ' Answers the next dialogs in order: "Button" or "Button|typed text" clicks that button of the
    ' dialog (after typing into its box); an Action(Of Form) gets the dialog.
    Protected Sub Answer(ByVal ParamArray answers() As Object)
        For Each a In answers
            Steps.Enqueue(a)
        Next
        Ticker.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal AndAlso x IsNot Handled)
        If f Is Nothing OrElse Steps.Count = 0 Then Return
        Handled = f
        Dim a = Steps.Dequeue()
        ' Posted, so that a dialog that the action opens gets this timer's ticks.
        If TypeOf a Is Action(Of Form) Then
            f.BeginInvoke(New Action(Sub()
                                         Try
                                             a.Invoke(f)
                                         Catch ex As Exception
                                             Failed = ex
                                             f.Close()
                                         End Try
                                     End Sub))
            Return
        End If
        Dim s = a.Split("|"c)
        If s.Length > 1 Then f.Controls.Cast(Of Control).First(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown)).Text = s(1)
        f.Controls.OfType(Of Button).First(Function(b) b.Text = s(0)).PerformClick()
    End Sub

    ' What the system's opener was asked to open.
    Protected Function Opened() As String
        Threading.Thread.Sleep(500)
        Return If(File.Exists(Folder & "opened"), File.ReadAllText(Folder & "opened"), "")
    End Function

    ' A data source: sheet A, then sheet B with the columns 姓名 and 金额 and two rows.
    Protected Sub DataBook()
        Dim Book As New Foxtable.XLS.Book()
        Book.NewSheet("A")(0, 0) = "x"
        Dim B = Book.NewSheet("B")
        B(0, 0) = "姓名"
        B(0, 1) = "金额"
        B(1, 0) = "张三"
        B(2, 0) = "李四"
        Book.Save(Folder & "data.xls")
    End Sub

    ' A saved template on that data source, with two positions; returns its identify.
    Protected Function Template(ByVal name As String) As Integer
        DataBook()
        Dim t = Host.DataTables("Sys_TemplateParameters").AddNew()
        t("LMName") = name
        t("DataSource") = ".\data.xls"
        t("DataSourceTable") = "B"
        Host.DataTables("Sys_TemplateParameters").Save()
        For Each f In {"姓名", "金额"}
            Dim p = Host.DataTables("Sys_CellPosition").AddNew()
            p("LMIdentify") = t("_Identify")
            p("FieldName") = f
        Next
        Host.DataTables("Sys_CellPosition").Save()
        Return t("_Identify")
    End Function

    ' The report wizard on a saved template chosen in the main list.
    Protected Function Reports() As Foxtable.WinForm.Form
        Dim Main = Start()
        Template("甲")
        Click(Main, "mnuEditLiuma")
        Click(Main, "mnuReport")
        Return Host.Forms("CreateReports")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Directory.Delete(Folder, True)
        Assert.Empty(Steps)
        Assert.Null(Failed)
    End Sub
End Class
