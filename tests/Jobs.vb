Public Class Jobs
    Inherits Harness

    <Fact>
    Public Sub Job01_StartShowsMainFormWithTreeAndHiddenTabs()
        Dim Main = Start()
        Assert.True(OO_00oOO.Window.Visible)
        Assert.IsType(Of TreeView)(Main.Controls("TreeView1"))
        Assert.False(Main.Controls("TabControl1").ShowTabs)
    End Sub

    <Fact>
    Public Sub Job02_CreateStoresTemplateAndGivesItsIdentifyToPositions()
        Dim Main = Start()
        Click(Main, "mnuCreateLiuma")
        Dim Edit = OO_00oOO.Forms("LiumaEdit")
        Assert.Equal("新建...", Edit.Text)
        Edit.Controls("txtLMName").Text = "月报"
        Click(Edit, "btnTableAdd")
        Edit.Controls("tblPosition").Table.Current("FieldName") = "姓名"
        Click(Edit, "mnuSaveLiuma")
        Assert.Equal("保存完毕.", Edit.Strips("stStatusBar").Items("lblInfo1").Text)
        Assert.Equal(1, Edit.Controls("tblPosition").Table.Rows.Count)
        Start()
        Dim Id = OO_00oOO.DataTables("Sys_TemplateParameters").Find("LMName = '月报'")("_Identify")
        Assert.Equal("姓名", OO_00oOO.DataTables("Sys_CellPosition").Find("LMIdentify = " & Id)("FieldName"))
    End Sub
End Class

Public Class Jobs2
    Inherits Harness

    <Fact>
    Public Sub Job03_EditShowsTheChosenTemplateWithOnlyItsPositions()
        Dim Main = Start()
        Template("甲")
        Dim Id = Template("乙")
        Main.Controls("tblTemplate").Table.Position = 1
        Click(Main, "mnuEditLiuma")
        Dim Edit = OO_00oOO.Forms("LiumaEdit")
        Assert.Equal(Id.ToString(), Edit.Controls("txtIdentify").Text)
        Assert.Equal(2, Edit.Controls("tblPosition").Table.Rows.Count)
        Edit.Controls("txtLMName").Text = "丙"
        Click(Edit, "mnuSaveLiuma")
        Start()
        Assert.Equal("丙", OO_00oOO.DataTables("Sys_TemplateParameters").Find("_Identify = " & Id)("LMName"))
        Assert.Equal(4, OO_00oOO.DataTables("Sys_CellPosition").Select("").Count)
    End Sub

    <Fact>
    Public Sub Job04_DeleteAfterConfirmationWithItsPositions()
        Dim Main = Start()
        Template("甲")
        Answer("No")
        Click(Main, "mnuDeleteLiuma")
        Assert.Equal(1, Main.Controls("tblTemplate").Table.Rows.Count)
        Answer("Yes")
        Click(Main, "mnuDeleteLiuma")
        Start()
        Assert.Empty(OO_00oOO.DataTables("Sys_TemplateParameters").Select(""))
        Assert.Empty(OO_00oOO.DataTables("Sys_CellPosition").Select(""))
    End Sub

    <Fact>
    Public Sub Job05_ReportsShowTheDataWithChecksAndPages()
        Dim Main = Start()
        Template("甲")
        Click(Main, "mnuReport")
        Assert.Equal("请先在列表中选择要生成的【流马】(数据记录).", RibbonMenu.StatusBar.Message1)
        Click(Main, "mnuEditLiuma")
        Click(OO_00oOO.Forms("LiumaEdit"), "mnuReport")
        Dim Report = OO_00oOO.Forms("CreateReports")
        Dim Rows As List(Of Foxtable.Row) = Report.Controls("tblData").Table.Rows
        Assert.Equal("李四", Rows(1)("姓名"))
        Report.Controls("chklstSelectQuest").Checked = True
        Assert.True(Rows.All(Function(r) r("选择")))
        Click(Report, "btnCheckAll")
        Assert.True(Rows.All(Function(r) Not r("选择")))
        Click(Report, "btnNext")
        Click(Report, "btnNext")
        Click(Report, "btnPrev")
        Assert.Equal(1, Report.Controls("TabControl1").SelectedIndex)
        Assert.True(Report.Controls("btnPrev").Enabled)
    End Sub

    <Fact>
    Public Sub Job06_ExportedTemplateImportsAsANewOne()
        Dim Main = Start()
        Template("甲")
        Answer("Save|" & Folder & "out.xls")
        Click(Main, "mnuExport")
        Answer("Open|" & Folder & "out.xls")
        Click(Main, "mnuImport")
        Dim Copy = OO_00oOO.DataTables("Sys_TemplateParameters").Find("_Identify = 2")
        Assert.Equal("甲", Copy("LMName"))
        Assert.Equal("B", Copy("DataSourceTable"))
        Assert.Equal(2, OO_00oOO.DataTables("Sys_CellPosition").Select("LMIdentify = 2 And FieldName In ('姓名', '金额')").Count)
    End Sub

    <Fact>
    Public Sub Job07_InitialiseEmptiesBothTablesAndCompactWritesTheStore()
        Dim Main = Start()
        Template("甲")
        Answer("Yes")
        Click(Main, "mnuInit")
        Assert.Empty(Main.Controls("tblTemplate").Table.Rows)
        Assert.Equal(0, Main.Controls("TreeView1").Nodes.Count)
        Click(Main, "mnuCompact")
        Assert.Equal("优化完成.", RibbonMenu.StatusBar.Message1)
        Assert.True(File.Exists(Folder & "Data/sys_Paramters.xml"))
        Start()
        Assert.Empty(OO_00oOO.DataTables("Sys_CellPosition").Select(""))
    End Sub

    <Fact>
    Public Sub Job08_RefreshFillsTheTreeAndReloadsTheList()
        Dim Main = Start()
        Template("甲")
        OO_00oOO.DataTables("Sys_TemplateParameters").AddNew()
        Click(Main, "btnRefresh")
        Assert.Equal("甲", Main.Controls("TreeView1").Nodes(0).Text)
        Assert.Equal(1, Main.Controls("tblTemplate").Table.Rows.Count)
    End Sub

    <Fact>
    Public Sub Job09_SettingsTakeFoldersAndTheTemplateFile()
        Dim Main = Start()
        Click(Main, "mnuSetting")
        Dim Setting = OO_00oOO.Forms("Setting")
        File.WriteAllText(Folder & "t.mdb", "")
        Answer("OK", "OK", "Open|" & Folder & "t.mdb")
        Click(Setting, "btnOpenPathReport")
        Click(Setting, "btnOpenPathImage")
        Click(Setting, "btnOpenAccessDB")
        Assert.EndsWith("\", Setting.Controls("txtRptPath").Text)
        Assert.EndsWith("\", Setting.Controls("txtPicPath").Text)
        Assert.Equal(Folder & "t.mdb", Setting.Controls("txtTplPath").Text)
    End Sub

    <Fact>
    Public Sub Job10_AboutVersionWebsiteAndShortcut()
        Dim Main = Start()
        Click(Main, "mnuAbout")
        Assert.Equal(3, Main.Controls("TabControl1").SelectedIndex)
        Answer("OK", "OK")
        Click(Main, "btnVersion")
        Click(Main, "btnWebsite")
        Raise(Main.Controls("Label57"), "OnClick")
        Assert.Equal("https://www.vendor.example/download/download4.html" & vbLf & "https://www.vendor.example" & vbLf, Opened())
        Dim Link = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "/流马.lnk"
        Click(Main, "btnShortcut")
        Assert.Contains("TargetPath=" & OO_00oOO.ApplicationPath & "Liuma.exe", File.ReadAllText(Link))
        File.Delete(Link)
    End Sub

    <Fact>
    Public Sub Job11_SplitterPositionsAreStored()
        Dim Main = Start()
        Main.Controls("MainTree").SplitterDistance = 250
        Main.Controls("HideLeft").SplitterDistance = 90
        Start()
        Assert.Equal("250", OO_00oOO.DataTables("sys_Paramters").Find("pa_type = 'SplitterDistance_main_center'")("pa_value"))
        Assert.Equal("90", OO_00oOO.DataTables("sys_Paramters").Find("pa_type = 'SplitterDistance_main_left'")("pa_value"))
    End Sub
End Class
