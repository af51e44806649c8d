Public Module Functions

    ' Mode 0 turns a path under the project folder into ".\rest", mode 1 turns ".\rest" back into
    ' a full path; anything else comes back unchanged.
    Public Function getAppPath(ByVal Args() As Object) As Object
        Dim FilePath As String = Args(0) & ""
        If Args(1) = 0 AndAlso FilePath.StartsWith(Host.ProjectPath, StringComparison.OrdinalIgnoreCase) Then
            Return ".\" & FilePath.Substring(Host.ProjectPath.Length)
        ElseIf Args(1) = 1 AndAlso FilePath.StartsWith(".\") Then
            Return Host.ProjectPath & FilePath.Substring(2)
        End If
        Return FilePath
    End Function

    ' The column names (first row) of a sheet of an Excel file, joined by "|".
    Public Function getDataSourceFields(ByVal Args() As Object) As Object
        Dim Sheet As Foxtable.XLS.Sheet = New Foxtable.XLS.Book(Args(0)).Sheets(CStr(Args(1)))
        Dim Fields As New List(Of String)
        For c As Integer = 0 To Sheet.ColCount - 1
            Fields.Add(Sheet(0, c))
        Next
        Return String.Join("|", Fields)
    End Function

    ' One node a template, by its name.
    Public Function PdfTree(ByVal Args() As Object) As Object
        Dim Tree As TreeView = Args(0)
        Tree.Nodes.Clear()
        For Each r As DataRow In Host.DataTables("Sys_TemplateParameters").Select("")
            Tree.Nodes.Add(r("LMName") & "")
        Next
        Return Nothing
    End Function

    Public Function LiumaTree(ByVal Args() As Object) As Object
        Return PdfTree({Args(0).Form.Controls("TreeView1")})
    End Function

    Private Function AllControls(ByVal Parent As Control) As List(Of Control)
        Dim List As New List(Of Control)
        For Each c As Control In Parent.Controls
            List.Add(c)
            List.AddRange(AllControls(c))
        Next
        Return List
    End Function

    ' Flat buttons on the whole form.
    Public Function SetControlStyle(ByVal Args() As Object) As Object
        For Each b As ButtonBase In AllControls(Args(0).Window).OfType(Of ButtonBase)()
            b.FlatStyle = FlatStyle.Flat
        Next
        Return Nothing
    End Function

    ' The system look on every strip of the form.
    Public Function SetFormStripsStyle(ByVal Args() As Object) As Object
        For Each s As ToolStrip In AllControls(Args(0).Window).OfType(Of ToolStrip)()
            s.RenderMode = ToolStripRenderMode.System
        Next
        Return Nothing
    End Function

    ' Deletes the template and its cell positions, and saves both tables.
    Public Function deleteLiuma(ByVal Args() As Object) As Object
        Dim Templates As DataTable = Host.DataTables("Sys_TemplateParameters")
        Dim Positions As DataTable = Host.DataTables("Sys_CellPosition")
        Templates.Find("_Identify = " & Args(0)).Delete()
        For Each r As DataRow In Positions.Select("LMIdentify = " & Args(0))
            r.Delete()
        Next
        Templates.Save()
        Positions.Save()
        Return Nothing
    End Function

    ' True when a PowerPoint application can be created.
    Public Function checkOfficeComponentsExist(ByVal Args() As Object) As Object
        Try
            CreateObject("PowerPoint.Application").Quit()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Writes the template and its cell positions to an Excel book, a sheet each.
    Public Function LiumaExport(ByVal Args() As Object) As Object
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel文件|*.xls"
        If dlg.ShowDialog() <> DialogResult.OK Then Return Nothing
        Dim Book As New Foxtable.XLS.Book()
        WriteSheet(Book.NewSheet("Template"), Host.DataTables("Sys_TemplateParameters"), "_Identify = " & Args(0))
        WriteSheet(Book.NewSheet("Position"), Host.DataTables("Sys_CellPosition"), "LMIdentify = " & Args(0))
        Book.Save(dlg.FileName)
        Return Nothing
    End Function

    Private Sub WriteSheet(ByVal Sheet As Foxtable.XLS.Sheet, ByVal dt As DataTable, ByVal Filter As String)
        Dim Cols As New List(Of String)
        For Each c As System.Data.DataColumn In dt.DataCols
            Sheet(0, Cols.Count) = c.ColumnName
            Cols.Add(c.ColumnName)
        Next
        Dim i As Integer = 1
        For Each r As DataRow In dt.Select(Filter)
            For c As Integer = 0 To Cols.Count - 1
                Sheet(i, c) = r(Cols(c)) & ""
            Next
            i += 1
        Next
    End Sub

    ' Adds the template of a book that LiumaExport wrote as a new one, with its cell positions.
    Public Function LiumaImport(ByVal Args() As Object) As Object
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Excel文件|*.xls;*.xlsx"
        If dlg.ShowDialog() <> DialogResult.OK Then Return Nothing
        Dim Book As New Foxtable.XLS.Book(dlg.FileName)
        Dim Identify As Integer = ReadSheet(Book.Sheets("Template"), Host.DataTables("Sys_TemplateParameters"), 0)
        ReadSheet(Book.Sheets("Position"), Host.DataTables("Sys_CellPosition"), Identify)
        Return Nothing
    End Function

    ' Adds the sheet's rows as new rows, with LMIdentify set to Identify, saves the table and
    ' returns the identify of the last row added.
    Private Function ReadSheet(ByVal Sheet As Foxtable.XLS.Sheet, ByVal dt As DataTable, ByVal Identify As Integer) As Integer
        Dim r As DataRow = Nothing
        For i As Integer = 1 To Sheet.RowCount - 1
            r = dt.AddNew()
            For c As Integer = 0 To Sheet.ColCount - 1
                Dim Col As String = Sheet(0, c)
                If Col = "LMIdentify" Then
                    r(Col) = Identify
                ElseIf Col <> "_Identify" Then
                    r(Col) = Sheet(i, c)
                End If
            Next
        Next
        dt.Save()
        Return If(r Is Nothing, 0, r("_Identify"))
    End Function
End Module
