' The rules, branches and error paths that the jobs rest on.
Public Class RuleTests

    <Fact>
    Public Sub LookupTypesAddTheirOwnConditions()
        Ui(Sub()
               Const f = "WEBAPI测试窗口"
               Forms(f).Show()
               Ctl(f, "ComboBox2").Value = "测试帐套"
               ' The text boxes are cleared because earlier tests on the same window may leave
               ' search text in them.
               For Each box In {"TextBox1", "TextBox2", "TextBox3"}
                   Ctl(f, box).Value = ""
               Next
               Ctl(f, "ComboBox1").Value = "事业部"
               Ctl(f, "Button1").PerformClick()
               Assert.Equal({"BM01"}, Column(f & "_Table1", "部门代码"))
               Ctl(f, "ComboBox1").Value = "即时库存查询"
               Ctl(f, "Button1").PerformClick()
               Assert.Equal({"M001"}, Column(f & "_Table1", "产品长代码"))
               ' The stock lookup also shows the internal material id, 501 for M001.
               Assert.Equal({"501"}, Column(f & "_Table1", "物料内码"))
               Ctl(f, "TextBox1").Value = "M00"
               Ctl(f, "Button1").PerformClick()
               ' A code prefix in TextBox1 widens the stock result from M001 to all three
               ' materials.
               Assert.Equal({"M001", "M002", "M003"}, Column(f & "_Table1", "产品长代码"))
               ' Operators and organisations match the organisation text on their own field only.
               Ctl(f, "TextBox1").Value = "OP"
               Ctl(f, "TextBox3").Value = "telretra"
               Ctl(f, "ComboBox1").Value = "制单人查询"
               Ctl(f, "Button1").PerformClick()
               Assert.Equal({"OP01"}, Column(f & "_Table1", "制单人代码"))
               Ctl(f, "TextBox1").Value = "10"
               Ctl(f, "ComboBox1").Value = "组织机构"
               Ctl(f, "Button1").PerformClick()
               Assert.Equal({"101"}, Column(f & "_Table1", "编码"))
               ' Cleared so this window's search text does not narrow later tests.
               Ctl(f, "TextBox1").Value = ""
               Ctl(f, "TextBox3").Value = ""
           End Sub)
    End Sub

    <Fact>
    Public Sub AnalyzingAFailedReadTellsTheParseFailure()
        Ui(Sub()
               Forms("WEBAPI测试窗口").Show()
               Messages.Clear()
               ' The text "err", as a failed read answers, cannot be parsed, so the function shows
               ' a message box instead of filling the table.
               Functions.Execute("WEBAPI_analyze", "WEBAPI测试窗口_Table1", "单据编号", "C", "err")
               Assert.Equal({"解析失败,请检查!"}, Messages)
           End Sub)
    End Sub

    <Fact>
    Public Sub MaterialChainStopsWhenTheUnauditFails()
        ' For M004 with id 504 and 1 as the last argument, the chain stops at the unaudit step and
        ' answers 反审失败_504.
        Ui(Sub() Assert.Equal("反审失败_504", Functions.Execute("Ag7hoxV9HciyxtYvy", "YOUR_ACCT_ID", "api_user_a", "YOUR_PASSWORD", "M004", "垫片", "", "", "外购", "套", 504, 1)))
    End Sub

    <Fact>
    Public Sub CombinedQueryNarrowsAFieldByItsNote()
        Ui(Sub()
               Const f = "综合查询"
               Forms(f).Show()
               ' RadioButton1 brings the header pane back in case an earlier test left
               ' RadioButton2 selected.
               Ctl(f, "RadioButton1").PerformClick()
               Ctl(f, "ComboBox2").Value = "本年度"
               Ctl(f, "ComboBox1").Value = "供应商甲的订单"
               ' The 甲 note on FSupplierId keeps only CGDD001 of the three purchase orders.
               Assert.Equal({"CGDD001"}, Column(f & "_Table1", "单据编号"))
               ' A document without a date filter still narrows by the note alone.
               Ctl(f, "ComboBox1").Value = "供应商银行账号"
               Assert.Equal({"C001"}, Column(f & "_Table1", "客户代码"))
           End Sub)
    End Sub

    <Fact>
    Public Sub SomeDayWaitsForTheDateAndMatchesItExactly()
        Ui(Sub()
               Const f = "调拨单"
               Forms(f).Show()
               Ctl(f, "ComboBox1").Value = "测试帐套"
               Ctl(f, "ComboBox2").Value = "某天"
               ' Choosing 某天 enables the date picker with no date, so nothing is loaded until a
               ' date is set and Button1 is clicked.
               Assert.True(Ctl(f, "DateTimePicker1").Enabled)
               Assert.Null(Ctl(f, "DateTimePicker1").Value)
               Ctl(f, "DateTimePicker1").Value = New Date(Date.Today.Year, 5, 3)
               Ctl(f, "Button1").PerformClick()
               ' Only the transfer dated 3 May of the current year matches; the day is compared
               ' exactly.
               Assert.Equal({"DB002"}, Column("调拨单_Table1", "单据编号"))
           End Sub)
    End Sub
End Class
