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
