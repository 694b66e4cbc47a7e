' The jobs of the program, each through the project as it opens and the K3 Cloud stand-in.
Public Class JobTests

    <Fact>
    Public Sub OpeningTheProjectShowsItsTablesAndSetsTheAccountSet()
        Ui(Sub()
               Assert.Equal("YOUR_ACCT_ID", Vars("K3CloudZTID"))
               Assert.Equal("api_user_a", Vars("K3CloudUSERNAME"))
               Assert.Equal("YOUR_PASSWORD", Vars("K3CloudMM"))
               Assert.Contains("物料", Window.Tabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
           End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingAMainTableOpensItsForm()
        Ui(Sub()
               Window.Tabs.SelectedTab = Window.Tabs.TabPages("物料")
               For Each pair In {({"WEB基础资料测试", "WEBAPI测试窗口"}), ({"采购及入库订单", "采购订单"}), ({"销售及出库订单", "销售订单"}), ({"调拨单", "调拨单"}), ({"综合查询", "综合查询"})}
                   Window.Tabs.SelectedTab = Window.Tabs.TabPages(pair(0))
                   Assert.Same(Tables(pair(0)), MainTable)
                   Assert.True(Forms(pair(1)).Window.Visible, pair(1))
               Next
               Window.Tabs.SelectedIndex = 0
           End Sub)
    End Sub

    <Fact>
    Public Sub SelectingCellsSetsTheHighlightColours()
        Ui(Sub()
               Dim grid = Tables("K3CloudZT").Grid
               grid.CurrentCell = grid(1, 0)
               Assert.Equal(Drawing.Color.LightSkyBlue, grid.DefaultCellStyle.SelectionBackColor)
               Assert.Equal(Drawing.Color.Black, grid.DefaultCellStyle.SelectionForeColor)
           End Sub)
    End Sub
End Class
