''' <summary>
''' Drives the program's main window and its child forms end to end through the inherited Harness.
''' Each test starts the project on a fresh temporary copy, works its menus, buttons and dialogs,
''' then checks controls, the host's data tables and files. A modal dialog blocks the click that
''' opens it, so its answers must be queued with Answer before that click. Dispose fails a test if a
''' queued answer was never used or an Action threw. Tests that need stored data call Template, and
''' many call Start again to reopen the project and read back what was saved.
''' </summary>
Public Class LiumaTests
    Inherits Harness

    <Fact>
    Public Sub StartShowsMainFormWithTreeAndHiddenTabs()
        Dim Main = Start()
        Assert.True(Host.Window.Visible)
        Assert.IsType(Of TreeView)(Main.Controls("TreeView1"))
        Assert.False(Main.Controls("TabControl1").ShowTabs)
        Assert.Equal(FlatStyle.Flat, Main.Controls("btnRefresh").FlatStyle)
        Assert.Equal(ToolStripRenderMode.System, Main.Strips("mnuStripLeft").RenderMode)
    End Sub

    <Fact>
    Public Sub CreateStoresTemplateAndGivesItsIdentifyToPositions()
        Dim Main = Start()
        Click(Main, "mnuCreateLiuma")
        Dim Edit = Host.Forms("LiumaEdit")
        Assert.Equal("新建...", Edit.Text)
        Edit.Controls("txtLMName").Text = "月报"
        Click(Edit, "btnTableAdd")
        Edit.Controls("tblPosition").Table.Current("FieldName") = "姓名"
        ' The identify box is emptied before saving. The lookup at the end finds the position only
        ' through the identify the store gave the template named 月报, so a position saved under any
        ' other value fails it.
        Edit.Controls("txtIdentify").Text = ""
        Click(Edit, "mnuSaveLiuma")
        Assert.Equal("保存完毕.", Edit.Strips("stStatusBar").Items("lblInfo1").Text)
        Assert.Equal(1, Edit.Controls("tblPosition").Table.Rows.Count)
        ' Reopens the project before the lookups, so they read the stored tables rather than the
        ' edit form's rows.
        Start()
        Dim Id = Host.DataTables("Sys_TemplateParameters").Find("LMName = '月报'")("_Identify")
        Assert.Equal("姓名", Host.DataTables("Sys_CellPosition").Find("LMIdentify = " & Id)("FieldName"))
    End Sub

    <Fact>
    Public Sub EditShowsTheChosenTemplateWithOnlyItsPositions()
        Dim Main = Start()
        Template("甲")
        Dim Id = Template("乙")
        ' Position 1 is the second saved row, 乙, whose identify Template returned as Id.
        Main.Controls("tblTemplate").Table.Position = 1
        Click(Main, "mnuEditLiuma")
        Dim Edit = Host.Forms("LiumaEdit")
        Assert.Equal(Id.ToString(), Edit.Controls("txtIdentify").Text)
        ' Every template from Template has two positions, so 2 here means only 乙's rows are shown,
        ' not all four.
        Assert.Equal(2, Edit.Controls("tblPosition").Table.Rows.Count)
        Edit.Controls("txtLMName").Text = "丙"
        Click(Edit, "mnuSaveLiuma")
        Start()
        Assert.Equal("丙", Host.DataTables("Sys_TemplateParameters").Find("_Identify = " & Id)("LMName"))
        ' Two positions for each of the two templates: saving the rename neither dropped nor
        ' duplicated any.
        Assert.Equal(4, Host.DataTables("Sys_CellPosition").Select("").Count)
    End Sub

    <Fact>
    Public Sub DeleteAfterConfirmationWithItsPositions()
        Dim Main = Start()
        Template("甲")
        ' The delete asks for confirmation in a modal box, so the answer is queued first; after
        ' "No" the one template is still listed.
        Answer("No")
        Click(Main, "mnuDeleteLiuma")
        Assert.Equal(1, Main.Controls("tblTemplate").Table.Rows.Count)
        Answer("Yes")
        Click(Main, "mnuDeleteLiuma")
        Start()
        Assert.Empty(Host.DataTables("Sys_TemplateParameters").Select(""))
        Assert.Empty(Host.DataTables("Sys_CellPosition").Select(""))
    End Sub

    <Fact>
    Public Sub ReportsShowTheDataWithChecksAndPages()
        Dim Main = Start()
        Template("甲")
        Click(Main, "mnuReport")
        ' The report command on the main window refuses until a template is opened for editing;
        ' the report is then started from the edit form.
        Assert.Equal("请先在列表中选择要生成的【流马】(数据记录).", RibbonMenu.StatusBar.Message1)
        Click(Main, "mnuEditLiuma")
        Click(Host.Forms("LiumaEdit"), "mnuReport")
        Dim Report = Host.Forms("CreateReports")
        Dim Rows As List(Of Foxtable.Row) = Report.Controls("tblData").Table.Rows
        ' Row 1 is the second data row of sheet B written by DataBook.
        Assert.Equal("李四", Rows(1)("姓名"))
        ' Ticking the box marks every row's 选择 column; btnCheckAll then turns them all off again
        ' from that all-checked state.
        Report.Controls("chklstSelectQuest").Checked = True
        Assert.True(Rows.All(Function(r) r("选择")))
        Click(Report, "btnCheckAll")
        Assert.True(Rows.All(Function(r) Not r("选择")))
        ' Two steps forward and one back: the wizard is on page index 1 and going back stays
        ' possible.
        Click(Report, "btnNext")
        Click(Report, "btnNext")
        Click(Report, "btnPrev")
        Assert.Equal(1, Report.Controls("TabControl1").SelectedIndex)
        Assert.True(Report.Controls("btnPrev").Enabled)
    End Sub

    <Fact>
    Public Sub ExportedTemplateImportsAsANewOne()
        Dim Main = Start()
        Template("甲")
        ' "Save|path" types the path into the save dialog's box and clicks its Save button.
        Answer("Save|" & Folder & "out.xls")
        Click(Main, "mnuExport")
        Answer("Open|" & Folder & "out.xls")
        Click(Main, "mnuImport")
        ' The only earlier template came from Template, so the test expects the imported copy to
        ' receive identify 2, with both positions carried over under it.
        Dim Copy = Host.DataTables("Sys_TemplateParameters").Find("_Identify = 2")
        Assert.Equal("甲", Copy("LMName"))
        Assert.Equal("B", Copy("DataSourceTable"))
        Assert.Equal(2, Host.DataTables("Sys_CellPosition").Select("LMIdentify = 2 And FieldName In ('姓名', '金额')").Count)
    End Sub

    <Fact>
    Public Sub InitialiseEmptiesBothTablesAndCompactWritesTheStore()
        Dim Main = Start()
        Template("甲")
        ' "Yes" confirms the initialise prompt; after it both the list and the tree are empty.
        Answer("Yes")
        Click(Main, "mnuInit")
        Assert.Empty(Main.Controls("tblTemplate").Table.Rows)
        Assert.Equal(0, Main.Controls("TreeView1").Nodes.Count)
        Click(Main, "mnuCompact")
        Assert.Equal("优化完成.", RibbonMenu.StatusBar.Message1)
        ' Compacting writes the parameter store under Data inside the copied project folder.
        Assert.True(File.Exists(Folder & "Data/sys_Paramters.xml"))
        Start()
        Assert.Empty(Host.DataTables("Sys_CellPosition").Select(""))
    End Sub

    <Fact>
    Public Sub RefreshFillsTheTreeAndReloadsTheList()
        Dim Main = Start()
        Template("甲")
        ' An unsaved blank template row is added; after refresh the list still holds one row and
        ' the tree's first node is 甲.
        Host.DataTables("Sys_TemplateParameters").AddNew()
        Click(Main, "btnRefresh")
        Assert.Equal("甲", Main.Controls("TreeView1").Nodes(0).Text)
        Assert.Equal(1, Main.Controls("tblTemplate").Table.Rows.Count)
    End Sub

    <Fact>
    Public Sub SettingsTakeFoldersAndTheTemplateFile()
        Dim Main = Start()
        Click(Main, "mnuSetting")
        Dim Setting = Host.Forms("Setting")
        File.WriteAllText(Folder & "t.mdb", "")
        ' The two folder pickers are accepted as they open with OK; the third dialog gets the
        ' typed database path.
        Answer("OK", "OK", "Open|" & Folder & "t.mdb")
        Click(Setting, "btnOpenPathReport")
        Click(Setting, "btnOpenPathImage")
        Click(Setting, "btnOpenAccessDB")
        ' Both chosen folders are stored with a trailing backslash.
        Assert.EndsWith("\", Setting.Controls("txtRptPath").Text)
        Assert.EndsWith("\", Setting.Controls("txtPicPath").Text)
        Assert.Equal(Folder & "t.mdb", Setting.Controls("txtTplPath").Text)
    End Sub

    <Fact>
    Public Sub AboutVersionWebsiteAndShortcut()
        Dim Main = Start()
        Click(Main, "mnuAbout")
        ' About switches the hidden-tab control to its fourth page, index 3.
        Assert.Equal(3, Main.Controls("TabControl1").SelectedIndex)
        ' Two message boxes are answered with OK. The opener stub appends each address it receives
        ' on its own line, and Opened waits half a second before reading them.
        Answer("OK", "OK")
        Click(Main, "btnVersion")
        Click(Main, "btnWebsite")
        Raise(Main.Controls("Label57"), "OnClick")
        Assert.Equal("https://www.vendor.example/download/download4.html" & vbLf & "https://www.vendor.example" & vbLf, Opened())
        Dim Link = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "/流马.lnk"
        Click(Main, "btnShortcut")
        ' The shortcut file on the desktop must point at Liuma.exe in the host's application path;
        ' it is deleted afterwards.
        Assert.Contains("TargetPath=" & Host.ApplicationPath & "Liuma.exe", File.ReadAllText(Link))
        File.Delete(Link)
    End Sub

    <Fact>
    Public Sub SplitterPositionsAreStored()
        Dim Main = Start()
        ' Moving the splitters is enough to store them: after reopening, sys_Paramters holds each
        ' distance as a string.
        Main.Controls("MainTree").SplitterDistance = 250
        Main.Controls("HideLeft").SplitterDistance = 90
        Start()
        Assert.Equal("250", Host.DataTables("sys_Paramters").Find("pa_type = 'SplitterDistance_main_center'")("pa_value"))
        Assert.Equal("90", Host.DataTables("sys_Paramters").Find("pa_type = 'SplitterDistance_main_left'")("pa_value"))
    End Sub

    <Fact>
    Public Sub DeveloperToolsAndHostCommands()
        Dim Main = Start()
        Template("甲")
        Click(Main, "mnuAbout")
        Click(Main, "btnEncodeShowSystable")
        Click(Main, "btnDevOpen")
        Dim Dev = Host.Forms("Dev")
        Assert.Equal("Sys_TemplateParameters", Dev.Controls("ComboBox1").Text)
        Click(Dev, "btnOpenPositions")
        Assert.Equal("Sys_CellPosition", Host.MainTable.Name)
        Click(Dev, "btnHideQAT")
        Assert.False(Host.QAT.Visible Or Host.TableCaptionVisible)
        ' The new table and the rename each take a typed name with OK; the last OK answers one
        ' more dialog raised by these buttons.
        Answer("OK|新表", "OK|改名", "OK")
        For Each b In {"btnAddTable", "btnRename", "Button1", "btnAppearance", "btnStructure", "btnFieldTypeModify", "btnConsole"}
            Click(Dev, b)
        Next
        Assert.True(Host.Tables.Contains("新表") And Host.Tables.Contains("改名"))
        ' Skip(2) passes over the first two open forms; the windows opened by the buttons follow
        ' in this order.
        Assert.Equal({"Table", "Structure", "Column", "Command"}, Application.OpenForms.Cast(Of Form).Select(Function(f) f.Text).Skip(2).ToArray())
        Assert.Null(Dev.Window)
    End Sub

    <Fact>
    Public Sub PositionRowsAddInsertCopyDelete()
        Start()
        Dim Edit = Show("LiumaEdit")
        Dim T As Foxtable.Table = Edit.Controls("tblPosition").Table
        ' Copy and delete on the empty grid each answer with a message (OK); btnTableAddMore asks
        ' for a count, given as 3.
        Answer("OK", "OK", "OK|3")
        Click(Edit, "btnTableCopy")
        Click(Edit, "btnTableDel")
        Click(Edit, "btnTableAdd")
        T.Current("FieldName") = "姓名"
        Click(Edit, "btnTableAddMore")
        Click(Edit, "btnTableInsert")
        ' One added row, three more, and one inserted: 1 + 3 + 1 = 5.
        Assert.Equal(5, T.Rows.Count)
        T.Position = 0
        Click(Edit, "btnTableCopy")
        ' Copying row 0 gives a sixth row and a second 姓名; deleting one brings the count back to
        ' 5.
        Assert.Equal(2, T.Rows.Where(Function(r) r("FieldName") = "姓名").Count)
        Click(Edit, "btnTableDel")
        Assert.Equal(5, T.Rows.Count)
        ' The template is unsaved, so its position rows carry identify 0.
        Assert.Equal(0, T.Rows(0)("LMIdentify"))
    End Sub

    <Fact>
    Public Sub TemplateAndDataSourceFilesChosenAndOpened()
        Start()
        DataBook()
        Dim Edit = Show("LiumaEdit")
        File.WriteAllText(Folder & "tpl.xls", "")
        ' The template file is picked through the open dialog; the OK is kept for the later
        ' missing-file click.
        Answer("Open|" & Folder & "tpl.xls", "OK")
        Click(Edit, "btnOpenFileTemplate")
        ' A file inside the project folder is stored relative to it, with a ".\" prefix.
        Assert.Equal(".\tpl.xls", Edit.Controls("txtTemplateFileName").Text)
        Raise(Edit.Controls("lblFileTipTemplate"), "OnClick")
        Edit.Controls("txtDataSource").Text = ".\data.xls"
        Raise(Edit.Controls("lblFileTipDataSource"), "OnClick")
        Edit.Controls("txtDataSource").Text = ".\none.xls"
        Raise(Edit.Controls("lblFileTipDataSource"), "OnClick")
        ' The template and the existing data file reach the opener as full paths; none.xls does
        ' not.
        Assert.Equal(Folder & "tpl.xls" & vbLf & Folder & "data.xls" & vbLf, Opened())
    End Sub

    <Fact>
    Public Sub DataSourceDialogListsSheetsPreviewsAndGivesFields()
        Start()
        DataBook()
        Dim Edit = Show("LiumaEdit")
        Dim Sheets As String = "", Preview As Integer
        ' The action runs inside the DataSource dialog that btnDataSource opens. Tick posts it, so
        ' the file dialog that cmbInputFile opens still gets ticks and is answered by the second
        ' step.
        Answer(New Action(Of Form)(Sub(f)
                                       Dim Dlg = Host.Forms("DataSource")
                                       Click(Dlg, "cmbInputFile")
                                       Dim Box As ComboBox = Dlg.Controls("ComboBox1")
                                       Sheets = String.Join("|", Box.Items.Cast(Of String))
                                       Box.SelectedIndex = 0
                                       Click(Dlg, "btnFetchData")
                                       Preview = Dlg.Controls("Table1").Table.Rows.Count
                                       Click(Dlg, "btnChooseDataSourceDone")
                                   End Sub), "Open|" & Folder & "data.xls")
        Click(Edit, "btnDataSource")
        ' The sheets are listed with B before A, and previewing B gives its two data rows.
        Assert.Equal("B|A", Sheets)
        Assert.Equal(2, Preview)
        ' The chosen source is stored as the relative path in brackets followed by the sheet name.
        Assert.Equal("[.\data.xls]B", Host.Vars.Var("Var_CellButton_DataSource_Value"))
        ' The header row of sheet B becomes the FieldName column's choice list.
        Assert.Equal("姓名|金额", Edit.Controls("tblPosition").Table.Cols("FieldName").ComboList)
    End Sub

    <Fact>
    Public Sub ReportOptions()
        Dim Report = Reports()
        Dim Status = Report.Strips("stStatusBar").Items("lblInfo1")
        Report.Controls("cboxModel").SelectedIndex = 1
        Assert.Equal("紧凑: 去掉空行后输出.", Status.Text)
        Report.Controls("cbxPicModel").SelectedIndex = 0
        Assert.Equal("原图: 按图片原始大小插入.", Status.Text)
        ' A hover has no PerformClick, so it is raised through OnMouseHover to show the file-name
        ' rule in the status bar.
        Raise(Report.Controls("txttrhFileNameRule"), "OnMouseHover")
        Assert.StartsWith("输出的报表文件规则", Status.Text)
        Answer("OK")
        Report.Controls("cbxValueKeySearchExcelFileIdFilePathTplKeyField").SelectedIndex = 1
        Report.Controls("txtIdFilePath").Value = "/out"
        Report.Controls("txtIdFilePathTplVl").Value = ""
        ' A folder value gets a trailing backslash, and an empty one becomes just "\".
        Assert.Equal("/out\", Report.Controls("txtIdFilePath").Text)
        Assert.Equal("\", Report.Controls("txtIdFilePathTplVl").Text)
    End Sub

    <Fact>
    Public Sub PowerPointTestAddsATitleSlideOnA16To9Page()
        Dim Report = Reports()
        ' The PowerPoint test writes its slide description to the console, which is captured here
        ' and restored after the click.
        Dim Out As New StringWriter, Old = Console.Out
        Console.SetOut(Out)
        Click(Report, "btnNext")
        Click(Report, "btnNext")
        Answer("OK")
        Click(Report, "btbCreatePptTest")
        Console.SetOut(Old)
        ' 959.8 x 540.0 points is the 16:9 page: 959.8 / 540 ≈ 1.777.
        Assert.Contains("Slide 1: ppLayoutTitle, 959.8 x 540.0 points", Out.ToString())
    End Sub
End Class

''' <summary>
''' Checks guards and helper rules that need no complete workflow.
''' </summary>
Public Class Rules
    Inherits Harness

    <Fact>
    Public Sub GetAppPathTurnsProjectPathsRelativeAndBack()
        Start()
        ' Mode 0 makes a path under the project relative with ".\"; mode 1 expands it again. Paths
        ' outside the project and plain names pass through unchanged.
        Dim AppPath = Function(p, mode) Host.Functions.Execute("getAppPath", {p, mode})
        Assert.Equal(".\d\a.xls", AppPath(Host.ProjectPath & "d\a.xls", 0))
        Assert.Equal(Host.ProjectPath & "d\a.xls", AppPath(".\d\a.xls", 1))
        Assert.Equal("/elsewhere/a.xls", AppPath("/elsewhere/a.xls", 0))
        Assert.Equal("B", AppPath("B", 1))
    End Sub

    <Fact>
    Public Sub CommandsRefuseWithoutASavedTemplate()
        Dim Main = Start()
        For Each m In {"mnuEditLiuma", "mnuDeleteLiuma", "mnuExport", "mnuReport"}
            ' The current-identify variable is set to 1 although no template is stored, so each
            ' command must refuse even with a nonzero identify.
            Host.Vars.Var("LM_Current_Identify") = 1
            RibbonMenu.StatusBar.Message1 = ""
            Click(Main, m)
            Assert.Equal("无记录或出错,无法操作.", RibbonMenu.StatusBar.Message1)
        Next
        Click(Main, "mnuCreateLiuma")
        ' A report on the unsaved new template answers with a message (OK), and CreateReports is
        ' not opened.
        Answer("OK")
        Click(Host.Forms("LiumaEdit"), "mnuReport")
        Assert.Null(Host.Forms("CreateReports").Window)
    End Sub

    <Fact>
    Public Sub ImportAndExportNeedOffice()
        Dim Main = Start()
        Template("甲")
        ' With Office marked as absent, import and export each answer with a message, and the
        ' template count stays one.
        Microsoft.Office.Interop.PowerPoint.Application.Installed = False
        Answer("OK", "OK")
        Click(Main, "mnuImport")
        Click(Main, "mnuExport")
        Microsoft.Office.Interop.PowerPoint.Application.Installed = True
        Assert.Single(Host.DataTables("Sys_TemplateParameters").Select(""))
    End Sub

    <Fact>
    Public Sub DataSourceDialogTypedPathAccessCsvAndOk()
        Start()
        DataBook()
        Dim Dlg = Show("DataSource")
        ' A typed relative path is resolved against the project, so the two sheets of data.xls are
        ' listed.
        Dlg.Controls("TextBox1").Text = ".\data.xls"
        Click(Dlg, "cmbInputFileExcel")
        Assert.Equal(2, Dlg.Controls("ComboBox1").Items.Count)
        Dlg.Controls("TextBox1").Text = ".\t.mdb"
        Answer("OK", "OK")
        Click(Dlg, "cmbInputFileExcel")
        Assert.True(Dlg.Controls("pnlAccessUsrPwd").Visible)
        Dlg.Controls("TextBox1").Text = ".\t.csv"
        Click(Dlg, "cmbInputFileExcel")
        Assert.True(Dlg.Controls("chkCsv").Visible)
        Click(Dlg, "btnOk")
        ' A CSV source is stored as its path alone, with no sheet part.
        Assert.Equal(".\t.csv", Host.Vars.Var("Var_CellButton_DataSource_Value"))
    End Sub
End Class
