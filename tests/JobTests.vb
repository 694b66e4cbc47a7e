' The jobs of the program, each through the project as it opens and the K3 Cloud stand-in.
Public Class JobTests

    <Fact>
    Public Sub OpeningTheProjectShowsItsTablesAndSetsTheAccountSet()
        Ui(Sub()
               ' These values come from the K3CloudZT row that Start adds to the copied data.
               Assert.Equal("YOUR_ACCT_ID", Vars("K3CloudZTID"))
               Assert.Equal("api_user_a", Vars("K3CloudUSERNAME"))
               Assert.Equal("YOUR_PASSWORD", Vars("K3CloudMM"))
               Assert.Contains("物料", Window.Tabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
           End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingAMainTableOpensItsForm()
        Ui(Sub()
               ' Starting from 物料 makes every selection in the loop a change, since selecting the
               ' tab that is already selected raises no change.
               Window.Tabs.SelectedTab = Window.Tabs.TabPages("物料")
               For Each pair In {({"WEB基础资料测试", "WEBAPI测试窗口"}), ({"采购及入库订单", "采购订单"}), ({"销售及出库订单", "销售订单"}), ({"调拨单", "调拨单"}), ({"综合查询", "综合查询"})}
                   Window.Tabs.SelectedTab = Window.Tabs.TabPages(pair(0))
                   Assert.Same(Tables(pair(0)), MainTable)
                   Assert.True(Forms(pair(1)).Window.Visible, pair(1))
               Next
               ' Back to the first tab, so later tests start from a known selection on the shared
               ' window.
               Window.Tabs.SelectedIndex = 0
           End Sub)
    End Sub

    <Fact>
    Public Sub SelectingCellsSetsTheHighlightColours()
        Ui(Sub()
               Dim grid = Tables("K3CloudZT").Grid
               ' Moving the current cell is what must set the selection colours.
               grid.CurrentCell = grid(1, 0)
               Assert.Equal(Drawing.Color.LightSkyBlue, grid.DefaultCellStyle.SelectionBackColor)
               Assert.Equal(Drawing.Color.Black, grid.DefaultCellStyle.SelectionForeColor)
           End Sub)
    End Sub

    <Fact>
    Public Sub WebApiTestWindowLooksUpBaseData()
        Ui(Sub()
               Const f = "WEBAPI测试窗口"
               ' Closes the form if it is open (the ?. skips a never-shown form), so it opens
               ' afresh with the single 请刷新 column.
               Forms(f).Window?.Close()
               Forms(f).Show()
               Assert.Equal({"请刷新"}, Tables(f & "_Table1").Cols.Select(Function(c) c.Name))
               Dim account = Ctl(f, "ComboBox2")
               ' Opening the drop-down fills ComboList from the account table; the one account row
               ' gives the single name.
               RaiseOn(account, "OnDropDown", EventArgs.Empty)
               Assert.Equal("测试帐套", account.ComboList)
               account.Value = "测试帐套"
               Ctl(f, "ComboBox1").Value = "物料查询"
               Ctl(f, "TextBox2").Value = "螺丝"
               Ctl(f, "Button1").PerformClick()
               Assert.Equal({"M001", "M003"}, Column(f & "_Table1", "产品代码"))
               ' TextBox3 narrows the earlier 螺丝 result of M001 and M003 down to M001.
               Ctl(f, "TextBox3").Value = "telretra"
               Ctl(f, "Button1").PerformClick()
               Assert.Equal({"M001"}, Column(f & "_Table1", "产品代码"))
               Ctl(f, "ComboBox1").Value = "产品线"
               Ctl(f, "Button1").PerformClick()
               Assert.Equal({"H3C"}, Column(f & "_Table1", "名称"))
               Ctl(f, "ComboBox1").Value = "客户查询"
               Ctl(f, "TextBox2").Value = "客户"
               ' Pressing Enter in TextBox2 must run the same search as Button1.
               RaiseOn(Ctl(f, "TextBox2"), "OnKeyDown", New KeyEventArgs(Keys.Enter))
               Assert.Equal({"C001"}, Column(f & "_Table1", "客户代码"))
           End Sub)
    End Sub

    <Fact>
    Public Sub WebApiTestWindowNamesAMissingOrUnknownAccountAndOpensTheAddForms()
        Ui(Sub()
               Const f = "WEBAPI测试窗口"
               Forms(f).Show()
               Ctl(f, "ComboBox1").Value = "物料查询"
               ' Cleared so only the two boxes from the clicks below are compared, in their order.
               Messages.Clear()
               Ctl(f, "ComboBox2").Value = ""
               Ctl(f, "Button1").PerformClick()
               Ctl(f, "ComboBox2").Value = "别的帐套"
               Ctl(f, "Button1").PerformClick()
               Assert.Equal({"请先选择金蝶云账号,谢谢!", "帐套选择有误,请重选.如有疑问请和系统管理员联系!"}, Messages)
               ' Buttons 2 to 5 together must open the four add forms checked below.
               For i = 2 To 5
                   Ctl(f, "Button" & i).PerformClick()
               Next
               For Each name In {"物料校验添加", "金蝶云往来业务编码添加", "金蝶云采购合同号添加", "金蝶云销售合同号添加"}
                   Assert.True(Forms(name).Window.Visible, name)
               Next
           End Sub)
    End Sub

    ''' <summary>On each page: the account list, a period preset that loads headers and the lines of the
    ''' current header, then lines only with the header pane collapsed.</summary>
    Private Sub LoadEachPage(f As String, pages As Integer)
        Forms(f).Show()
        Messages.Clear()
        For k = 1 To pages
            ' Only forms with several pages have TabControl1; page k is tab index k - 1.
            If pages > 1 Then CType(Ctl(f, "TabControl1"), TabControl).SelectedIndex = k - 1
            ' 调拨单 uses SplitContainer4; the other forms use 2k, so page 1 uses SplitContainer2 and
            ' page 4 SplitContainer8.
            Dim split = "SplitContainer" & If(f = "调拨单", 4, 2 * k)
            ' Page k pairs its controls by index: k = 3 gives account ComboBox5, period ComboBox6,
            ' headers in Table5, lines in Table6 and RadioButtons 5 and 6.
            Dim account = Ctl(f, "ComboBox" & (2 * k - 1))
            RaiseOn(account, "OnDropDown", EventArgs.Empty)
            Assert.Equal("测试帐套", account.ComboList)
            account.Value = "测试帐套"
            ' Clearing first makes 本年度 a change even when an earlier test left it selected.
            Ctl(f, "ComboBox" & (2 * k)).Value = ""
            Ctl(f, "ComboBox" & (2 * k)).Value = "本年度"
            Dim headers = Column(f & "_Table" & (2 * k - 1), "单据编号")
            Dim lines = Column(f & "_Table" & (2 * k), "单据编号")
            Assert.NotEmpty(headers)
            Assert.NotEmpty(lines)
            ' With the line pane shown, the lines belong only to the current header, which is the
            ' first one loaded.
            Assert.All(lines, Sub(n) Assert.Equal(headers(0), n))
            Assert.False(Ctl(f, split).Panel2.Collapsed)
            Ctl(f, "ComboBox" & (2 * k)).Value = "全部"
            ' All test data lie in the current year, so 全部 must give the same headers as 本年度.
            Assert.Equal(headers, Column(f & "_Table" & (2 * k - 1), "单据编号"))
            ' RadioButton 2k collapses the header pane and loads lines for every header, compared
            ' as a sorted set of distinct order numbers.
            Ctl(f, "RadioButton" & (2 * k)).PerformClick()
            Assert.True(Ctl(f, split).Panel2.Collapsed)
            Assert.Equal(headers.OrderBy(Function(n) n), Column(f & "_Table" & (2 * k), "单据编号").Distinct().OrderBy(Function(n) n))
            ' RadioButton 2k - 1 restores the header pane for the next page and for later tests.
            Ctl(f, "RadioButton" & (2 * k - 1)).PerformClick()
        Next
        ' No message box may appear anywhere across the pages.
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub PurchaseFormLoadsOrdersReceiptsPayablesAndPayments()
        Ui(Sub() LoadEachPage("采购订单", 4))
    End Sub

    <Fact>
    Public Sub SaleFormLoadsOrdersDeliveriesReceivablesAndReceipts()
        Ui(Sub()
               LoadEachPage("销售订单", 4)
               CType(Ctl("销售订单", "TabControl1"), TabControl).SelectedIndex = 1
               ' CheckBox1 on the second page narrows both tables, to XSCK001 and its M001 line;
               ' unchecking brings back both lines.
               Ctl("销售订单", "CheckBox1").Checked = True
               Assert.Equal({"M001"}, Column("销售订单_Table4", "物料编码"))
               Assert.Equal({"XSCK001"}, Column("销售订单_Table3", "单据编号"))
               Ctl("销售订单", "CheckBox1").Checked = False
               Assert.Equal(2, Column("销售订单_Table4", "物料编码").Count)
           End Sub)
    End Sub

    <Fact>
    Public Sub TransferFormLoadsTransfers()
        Ui(Sub() LoadEachPage("调拨单", 1))
    End Sub

    <Fact>
    Public Sub ChoosingAPurchaseHeaderShowsItsLines()
        Ui(Sub()
               LoadEachPage("采购订单", 1)
               ' After loading, the lines are those of the first header, with tax-inclusive prices
               ' 11.3 and 22.6.
               Assert.Equal({"11.3", "22.6"}, Column("采购订单_Table2", "含税单价"))
               Dim grid = Tables("采购订单_Table1").Grid
               ' Row index 1 is the second header, so the lines switch to CGDD002.
               grid.CurrentCell = grid(grid.Columns("单据编号").Index, 1)
               Assert.Equal({"CGDD002"}, Column("采购订单_Table2", "单据编号"))
           End Sub)
    End Sub

    <Fact>
    Public Sub CombinedQueryRunsAConfiguredDocument()
        Ui(Sub()
               Const f = "综合查询"
               Forms(f).Show()
               Messages.Clear()
               Dim document = Ctl(f, "ComboBox1")
               RaiseOn(document, "OnDropDown", EventArgs.Empty)
               ' ComboList joins the names of the three query rows that Start adds, with "|".
               Assert.Equal("采购订单|供应商甲的订单|供应商银行账号", document.ComboList)
               Ctl(f, "ComboBox2").Value = "本年度"
               document.Value = "采购订单"
               Assert.Equal({"CGDD001", "CGDD002", "CGDD003"}, Column(f & "_Table1", "单据编号"))
               ' Of query 1's six field rows, only these three captions become header columns;
               ' 物料编码 is shown in Table2.
               Assert.Equal({"单据编号", "日期", "供应商"}, Tables(f & "_Table1").Cols.Select(Function(c) c.Name))
               Assert.Equal({"M001", "M002", "M003", "M003"}, Column(f & "_Table2", "物料编码"))
               Dim grid = Tables(f & "_Table1").Grid
               ' Column 0, row 2 is the third header, so Table2 shows only CGDD003's line.
               grid.CurrentCell = grid(0, 2)
               Assert.Equal({"CGDD003"}, Column(f & "_Table2", "单据编号"))
               Ctl(f, "RadioButton2").PerformClick()
               Assert.True(Ctl(f, "SplitContainer2").Panel2.Collapsed)
               ' With the header pane collapsed, Table2 shows the lines of all headers again, four
               ' in all.
               Assert.Equal(4, Column(f & "_Table2", "单据编号").Count)
               Ctl(f, "ComboBox2").Value = "全部"
               Assert.Empty({"CGDD001", "CGDD002", "CGDD003"}.Except(Column(f & "_Table2", "单据编号")))
               Assert.Empty(Messages)
           End Sub)
    End Sub

    <Fact>
    Public Sub MaterialTableOffersChoicesFillsTheGroupCodeAndDefaultsNewRows()
        Ui(Sub()
               Dim materials = Tables("物料")
               Window.Tabs.SelectedTab = Window.Tabs.TabPages("物料")
               materials.AddNew()
               Dim row = materials.Rows(0)
               ' A new row takes these defaults; the group code 1.01 comes from the H3C row Start
               ' adds to 金蝶云产品线对照表.
               Assert.Equal({"H3C", "外购", "PCS", "1.01"}, {row("产品线"), row("物料属性"), row("基本单位"), row("分组代码")})
               row("产品线") = "未知产品线"
               ' A product line with no match, or none at all, must clear the group code rather
               ' than keep the old one.
               Assert.Null(row("分组代码"))
               row("产品线") = "H3C"
               Assert.Equal("1.01", row("分组代码"))
               row("产品线") = Nothing
               Assert.Null(row("分组代码"))
               Dim grid = materials.Grid
               For Each pair In {({"基本单位", "PCS|套"}), ({"物料属性", "外购|服务"})}
                   grid.CurrentCell = grid(grid.Columns(pair(0)).Index, 0)
                   ' BeginEdit creates the TextBox editing control whose autocomplete source holds
                   ' the column's choices, joined here with "|".
                   grid.BeginEdit(True)
                   Assert.Equal(pair(1), String.Join("|", CType(grid.EditingControl, System.Windows.Forms.TextBox).AutoCompleteCustomSource.Cast(Of String)))
                   ' Cancelling before ending the edit leaves the row's values unchanged for later
                   ' assertions.
                   grid.CancelEdit()
                   grid.EndEdit()
               Next
           End Sub)
    End Sub
End Class
