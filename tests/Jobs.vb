Public Class Jobs
    Inherits Harness

    <Fact>
    Public Sub Job01_StartShowsMainFormWithTreeAndHiddenTabs()
        Dim Main = Start()
        Assert.True(OO_00oOO.Window.Visible)
        Assert.IsType(Of TreeView)(Main.Controls("TreeView1"))
        Assert.False(Main.Controls("TabControl1").ShowTabs)
    End Sub
End Class
