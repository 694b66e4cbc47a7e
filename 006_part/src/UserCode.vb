' Reads purchase data into a query form with four tabs: purchase orders, in-stock bills, payables
' and payment bills. Each tab has its own account drop-down, period drop-down, pair of date
' pickers, header radio button, split container and pair of 采购订单_Table tables. A period handler
' turns the chosen period into a start and end date and then clicks that tab's button (Button1 to
' Button4). Each reader takes the account and period from its own combo and picker pair and looks
' the account up in K3CloudZT. It passes that row's K3CloudZTID, K3CloudUSERNAME and K3CloudMM
' values with a form id, field list and filter to WEBAPI_read, then passes the result to
' WEBAPI_analyze along with a target table, column names and type codes. Option Compare Text makes
' every string comparison below case-insensitive, including the Select Case on period names and
' the account-set checks.
Option Compare Text
Imports Foxtable

''' <summary>
''' No module-level fields exist, so the handlers share state only through the form's controls and
''' the eight 采购订单_Table tables.
''' </summary>
Public Module UserCode
    ''' <summary>
    ''' Runs the same single-column query, aliased 请刷新, into 采购订单_Table1 through _Table8. Each table
    ''' then shows that one column until a reader refills it.
    ''' </summary>
    Public Sub AV4ANDJvx7KBpFBaP(e As Foxtable.FormEventArgs)
        Dim sql As String = " select C AS 请刷新  from {列属性} where C='-1ewrw322##3-'  "
        ' Tables 1/2 belong to the order reader, 3/4 to the in-stock reader, 5/6 to the payable
        ' reader and 7/8 to the payment-bill reader, so this loop covers every table the readers
        ' fill.
        For index As Integer = 1 To 8
            Tables("采购订单_Table" & index).Fill(sql, True)
            ' Width 160 is applied to the 请刷新 column only; the readers later set their own visible
            ' columns.
            Tables("采购订单_Table" & index).SetColVisibleWidth("请刷新|160")
        Next
    End Sub

    ''' <summary>
    ''' Clicks Button1, the same button the ComboBox2 period handler clicks after it sets
    ''' DateTimePicker1 and DateTimePicker2.
    ''' </summary>
    Public Sub Aasc7t0O2SL7g2ETH(e As Foxtable.ControlEventArgs)  '采购订单
        e.Form.Controls("Button1").PerformClick

    End Sub
    Public Sub Ab8qDr7YiX1d0eHsw(e As Foxtable.ControlEventArgs)
        ' Builds the drop-down from the ZTMC values of K3CloudZT rows whose ZTMC is not empty,
        ' sorted by ZTMC. The readers then look up the chosen value with a ztmc filter, so the
        ' list and that lookup use the same column.
        e.Sender.ComboList = DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")
    End Sub

    ''' <summary>
    ''' Runs in two passes over the ComboBox2 value. The first pass sets which pickers the user may
    ''' edit, and the second fills both pickers for the named periods and then triggers Button1.
    ''' </summary>
    Public Sub AW6OxoHZTOnFdGKRL(e As Foxtable.ControlEventArgs)
        Dim str As String = e.Form.Controls("ComboBox2").value
        Select Case str
            ' 某天 enables only DateTimePicker1 and clears both pickers. The reader then builds an
            ' equality filter from DateTimePicker1 alone.
            Case "某天"
                e.Form.Controls("DateTimePicker1").Enabled = True
                e.Form.Controls("DateTimePicker2").Enabled = False
                e.Form.Controls("DateTimePicker2").value = Nothing
                e.Form.Controls("DateTimePicker1").value = Nothing
            ' 某段时间 enables both pickers and clears them, leaving the range for the user to enter.
            Case "某段时间"
                e.Form.Controls("DateTimePicker1").Enabled = True
                e.Form.Controls("DateTimePicker2").Enabled = True
                e.Form.Controls("DateTimePicker2").value = Nothing
                e.Form.Controls("DateTimePicker1").value = Nothing

            ' Every named period, and any unknown value, disables both pickers, so the dates
            ' computed below show but cannot be edited.
            Case Else
                e.Form.Controls("DateTimePicker1").Enabled = False
                e.Form.Controls("DateTimePicker2").Enabled = False

        End Select
        ' This second pass sets the dates. Neither 某天 nor 某段时间 has a case here, so both reach Case
        ' Else and exit before Button1 is clicked.
        Select Case str

            Case "今天"
                e.Form.Controls("DateTimePicker1").value = Date.Today
                e.Form.Controls("DateTimePicker2").value = Date.Today

            Case "昨天"
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(-1)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(-1)

            ' DayOfWeek counts Sunday as 0, so the week runs Sunday to Saturday. On a Wednesday
            ' (3), the start is today minus 3 days and the end is today plus 3 days.
            Case "本周"
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek)

            ' This is the 本周 range moved back 7 days. On a Wednesday, the start is today minus 10
            ' days and the end is today minus 4 days.
            Case "上周"
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek - 7)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek - 7)

            ' On day 17 of a month, AddDays(-16) gives day 1. Adding one month and then
            ' subtracting one day gives the last day of the current month, whatever its length.
            Case "本月"
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(1 - Date.Today.Day)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(1).AddDays(-1)

            ' On day 17, the start is day 1 of this month moved back one month. The end,
            ' AddDays(-17), lands on the last day of the previous month, so months of different
            ' lengths need no special handling.
            Case "上月"
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(-1)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(0 - Date.Today.Day)

            Case "本季度"
                ' Finds the first month of the current quarter. For month 8, Floor((8-1)/3) = 2,
                ' and 2*3+1 = 7. For month 12, Floor(11/3) = 3, giving 10. The end adds 3 months
                ' to the quarter start and subtracts a day.
                Dim dtm As DateTime = New DateTime(Date.Today.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker1").value = dtm
                e.Form.Controls("DateTimePicker2").value = dtm.AddMonths(3).AddDays(-1)

            Case "上季度"
                ' Starts from the current quarter's first day. In month 2 the quarter starts in
                ' month 1, so the range runs from day 1 of month 10 of the previous year to the
                ' last day of month 12 of that year.
                Dim dtm As DateTime = New DateTime(Date.Today.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker1").value = dtm.AddMonths(-3)
                ' AddMonths(0) leaves the quarter start unchanged, so the end is the day before
                ' the current quarter begins.
                e.Form.Controls("DateTimePicker2").value = dtm.AddMonths(0).AddDays(-1)

            ' Unlike the two quarter cases, this is a rolling range ending today: the start is the
            ' same day number three months back.
            Case "近季度"
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker2").value = Date.Today

            Case "本年度"
                Dim dtm As DateTime = New DateTime(DateTime.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker1").value = dtm
                ' Twelve months after the first day of the year, minus one day, is the last day of
                ' the same year.
                e.Form.Controls("DateTimePicker2").value = dtm.AddMonths(12).AddDays(-1)

            Case "上年度"
                ' This clear is overwritten two lines later by the previous year's last day.
                e.Form.Controls("DateTimePicker2").value = Nothing
                Dim dtm As DateTime = New DateTime(DateTime.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker1").value = dtm
                e.Form.Controls("DateTimePicker2").value = dtm.AddMonths(12).AddDays(-1)

            Case "全部"
                ' 全部 leaves both pickers empty, and the readers then build no date filter.
                e.Form.Controls("DateTimePicker2").value = Nothing
                e.Form.Controls("DateTimePicker1").value = Nothing

            ' Values with no date case, 某天 and 某段时间 included, end here without a read; the pickers
            ' stay as the first pass left them.
            Case Else
                Exit Sub
        End Select


        ' Reached only for periods that filled the pickers, or for 全部; this click starts the order
        ' read with the new dates.
        e.Form.Controls("Button1").PerformClick
    End Sub

    ''' <summary>
    ''' Reads purchase orders into 采购订单_Table1 (headers) and 采购订单_Table2 (lines), taking the account
    ''' from ComboBox1 and the period from ComboBox2 and DateTimePicker1/2.
    ''' </summary>
    Public Sub AQdHQpDxPpsJIvcOn(e As Foxtable.ControlEventArgs)  '读取采购订单
        ' Start of the elapsed-time measurement; the measured span includes both web reads and all
        ' table formatting.
        Dim startTime As DateTime = DateTime.Now
        Dim account, filter, period, scm_form, contractField, fieldKeys, captions, datatype, result As String
        Dim accountRow As Foxtable.DataRow
        Dim rw As Foxtable.Row
        account = Forms("采购订单").Controls("ComboBox1").value
        ' The label is updated before the account is checked, and DoEvents lets it repaint before
        ' the blocking web calls start.
        Forms("采购订单").Controls("Label10").text = "正在读取【" & account & "】采购订单,请稍等..."
        Application.DoEvents()
        period = Forms("采购订单").Controls("ComboBox2").value
        ' The pickers' values are joined into the filter in their default string form. The 某天 case
        ' compares FDate to DateTimePicker1 only.
        If period = "某天" Then
            filter = "  FDate= '" & Forms("采购订单").Controls("DateTimePicker1").value & "'  "
        ElseIf period = "全部" Then
            ' The 1=1 keeps the filter a valid expression, so the telretra condition can still be
            ' added with a leading and.
            filter = "  1=1  "
        Else
            ' Every other period, named ones included, becomes an inclusive FDate range between
            ' the two pickers.
            filter = "  FDate>= '" & Forms("采购订单").Controls("DateTimePicker1").value & "' and FDate <= '" & Forms("采购订单").Controls("DateTimePicker2").value & "'   "
        End If
        ' Every read is limited to purchase organisations whose name contains telretra.
        filter = filter & " and FPurchaseOrgId.fname like '%telretra%'  "

        ' With no account chosen, only the message is shown. The label keeps its loading text,
        ' because only the success path writes the elapsed time.
        If account = "" Then
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else
            ' Takes the first K3CloudZT row whose ztmc equals the chosen account, with no sort. If
            ' no row is found, the else branch below shows the account-set error.
            accountRow = DataTables("K3CloudZT").Find("ztmc='" & account & "'", "", 0)
            If accountRow IsNot Nothing Then

                ' The account-set name decides which field fills 采购合同号, in both the header list
                ' and the line list below.
                If account = "正式帐套" OrElse account = "金证集团2022" Then
                    contractField = "F_BHR_BaseCGHTH.fname"
                Else
                    contractField = "F_BHR_Base1.fname"
                End If

                '读取主单
                If Forms("采购订单").Controls("RadioButton1").checked Then
                    ' Header mode shows Panel2 of SplitContainer2; line mode collapses it further
                    ' down.
                    Forms("采购订单").Controls("SplitContainer2").Panel2.Collapsed = False
                    scm_form = "PUR_PurchaseOrder"
                    ' fieldKeys, captions and datatype line up by position: the nth field gets the
                    ' nth column name and the nth type code (C, D, B or I). This header set has 23
                    ' of each, so keep the three in step when adding or removing a field.
                    fieldKeys = "FBillNo,FDocumentStatus,FDate,FPurchaseOrgId.fname, FSupplierId.fname, FPurchaseDeptId.fname, FBase.fname ,FBase1.fname ,F_BHR_DDLB ,FREMARK,    F_TENU_Text1,F_TENU_Assistant1.FDataValue,F_TENU_Assistant.FDataValue ,F_TENU_Text ,F_BHR_Base.fname ,F_BHR_SYB.fname, FText , " & contractField & " ,F_BHR_Text1 ,F_BHR_Text ,FBillAmount ,FBillAllAmount ,FBillTaxAmount  "
                    ' In this header list FText fills 采购订单号 and contractField fills 采购合同号.
                    captions = "单据编号,单据状态,采购日期,采购组织,供应商,采购部门,                                         销售合同号,销售部门,订单类别,备注,                  项目订单号,订单类型,产品线,项目名称,客户,事业部,                                                                      采购订单号,  采购合同号,办事处,流程单据编号,金额,价税合计,税额"
                    datatype = "C,C,D,C,C,C,C,C,C,C,  C,C,C,C,C, C,C,C,C,C,B, B,B"
                    ' The account row supplies the first three arguments. The form id, field list
                    ' and filter follow, and the result text goes unchanged to WEBAPI_analyze.
                    result = Functions.Execute("WEBAPI_read", accountRow("K3CloudZTID"), accountRow("K3CloudUSERNAME"), accountRow("K3CloudMM"), scm_form, fieldKeys, filter)
                    Functions.Execute("WEBAPI_analyze", "采购订单_Table1", captions, datatype, result)
                    ' Column names here must match the captions exactly. For example, 采购订单号 is the
                    ' FText column and 价税合计 is FBillAllAmount.
                    Tables("采购订单_Table1").SetColVisibleWidth("单据编号|80|采购日期|80|供应商|80|采购订单号|90|采购合同号|80|价税合计|80|事业部|80|产品线|80|办事处|80|订单类型|80|项目订单号|80|项目名称|80|客户|80|流程单据编号|80|采购部门|80|销售部门|80|备注|80")
                    ' The #,##0.00 format displays 1234.5 as 1,234.50.
                    DataTables("采购订单_Table1").DataCols("价税合计").SetFormat("#,##0.00")
                    Tables("采购订单_Table1").AutoSizeCols(2)
                End If

                ' Unlike the header block, this block always runs, so Table2 is refilled even in
                ' line mode. Table1 keeps whatever an earlier header read left in it.
                scm_form = "PUR_PurchaseOrder"
                ' Lines are read in every mode, with 40 fields, 40 names and 40 type codes. FText
                ' is not in this list, so contractField is the 17th entry and lands on 采购合同号.
                fieldKeys = "FBillNo,FDocumentStatus,FDate,FPurchaseOrgId.fname, FSupplierId.fname, FPurchaseDeptId.fname,   FBase.fname ,FBase1.fname ,F_BHR_DDLB ,FREMARK,    F_TENU_Text1,F_TENU_Assistant1.FDataValue,F_TENU_Assistant.FDataValue ,F_TENU_Text ,F_BHR_Base.fname ,F_BHR_SYB.fname,  " & contractField & " ,F_BHR_Text1 ,F_BHR_Text ,FBillAmount,FBillTaxAmount,FBillAllAmount ,FMaterialId.fnumber,FQty,FPrice,FEntryAmount ,FAllAmount ,FEntryTaxRate,FTaxNetPrice,FEntryNote,FStockInQty,FInvoiceQty,FInvoiceAmount,FMaterialName,FModel,FTaxPrice,FEntryPayOrgId.fname,FEntrySettleOrgId.fname,FStockId.fname,FMaterialId.FDescription "
                captions = "单据编号,单据状态,采购日期,采购组织,供应商,采购部门,                                            销售合同号,销售部门,订单类别,备注,                项目订单号,  订单类型,                     产品线,                      项目名称,    客户,               事业部,         采购合同号,        办事处,流程单据编号,     金额,       税额,         价税合计,        物料编码,        采购数量,产品单价,产品金额,产品价税合计, 税率,         净价,        产品备注, 累计入库数量,应付数量,应付金额,         物料名称,    规格型号,含税单价,付款组织,结算组织,仓位名称,产品描述"
                ' The line list has 19 header-type codes, then B,B,B for 金额, 税额 and 价税合计, then 18
                ' codes for the line fields. FQty, FStockInQty and FInvoiceQty are typed I.
                datatype = "C,C,D,C,C,C,  C,C,C,C,   C,C,C,                                                                                                                                                                                                       C,C,C,C,C,C,                                                                                 B,B,B,                                      C,I,B,B,B,B,B,C,I,I,B,C,C,B,C,C,C,C"
                result = Functions.Execute("WEBAPI_read", accountRow("K3CloudZTID"), accountRow("K3CloudUSERNAME"), accountRow("K3CloudMM"), scm_form, fieldKeys, filter)
                Functions.Execute("WEBAPI_analyze", "采购订单_Table2", captions, datatype, result)
                ' In header mode, Table2 is narrowed to the lines of whichever Table1 row is
                ' current, matched on 单据编号.
                If Forms("采购订单").Controls("RadioButton1").checked Then
                    Tables("采购订单_Table2").SetColVisibleWidth("单据编号|80|采购日期|80|采购合同号|80|物料编码|120|物料名称|200|规格型号|150|产品描述|90|采购数量|60|含税单价|60|产品价税合计|60|仓位名称|90|税率|80|产品备注|150|累计入库数量|80|应付数量|80")
                    rw = Tables("采购订单_Table1").Current
                    ' If Table1 has no current row, Table2's filter is not touched by this read.
                    If rw IsNot Nothing Then
                        Tables("采购订单_Table2").Filter = "[单据编号]='" & rw("单据编号") & "'"
                    End If
                Else
                    ' Line mode collapses the panel and shows a wider set of columns in Table2.
                    ' This set repeats header fields such as 事业部, 项目名称 and 客户, so each line can be
                    ' read without its header.
                    Forms("采购订单").Controls("SplitContainer2").Panel2.Collapsed = True
                    Tables("采购订单_Table2").SetColVisibleWidth("单据编号|80|采购日期|80|采购合同号|80|物料编码|120|物料名称|200|规格型号|150|采购数量|60|含税单价|60|产品价税合计|60|仓位名称|90|税率|80|产品备注|150|事业部|80|产品线|80|办事处|80|订单类型|80|项目订单号|80|项目名称|80|客户|80|应付数量|80|流程单据编号|80")
                End If
                ' Both formats are set after WEBAPI_analyze has refilled Table2, so they apply to
                ' the columns that read just built.
                DataTables("采购订单_Table2").DataCols("含税单价").SetFormat("#,##0.00")
                DataTables("采购订单_Table2").DataCols("产品价税合计").SetFormat("#,##0.00")
                Tables("采购订单_Table2").AutoSizeCols(2)
                Dim endtime As DateTime = DateTime.Now
                ' Subtracting the two DateTime values gives a TimeSpan; a read lasting two and a
                ' half seconds shows as 耗时:2.5秒.
                Dim time1 = endtime - startTime
                Forms("采购订单").Controls("Label10").text = "耗时:" & time1.TotalSeconds & "秒"
            Else
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If

        ' Runs on every path, including the two message-box exits.
        RibbonMenu.StatusBar.Reset()
    End Sub
    ''' <summary>
    ''' Clicks Button1, the same button the ComboBox2 period handler clicks.
    ''' </summary>
    Public Sub AfTCgzDNrHTTMR9iB(e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button1").PerformClick
    End Sub

    ''' <summary>
    ''' Clicks Button1, the same button the ComboBox2 period handler clicks.
    ''' </summary>
    Public Sub AOPEXqrpIichL0sYD(e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button1").PerformClick
    End Sub
    Public Sub AEfZhSZj9Zt6ss21T(e As Foxtable.ControlEventArgs)  '采购订单
        ' Same list source and sort as the ComboBox1 list, so all account drop-downs offer the
        ' same account sets.
        e.Sender.ComboList = DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")
    End Sub

    ''' <summary>
    ''' Follows the same two passes as the ComboBox2 handler, but reads ComboBox4, drives
    ''' DateTimePicker3 and DateTimePicker4, and finishes by clicking Button2.
    ''' </summary>
    Public Sub ADnJcPs3aVzbbHEd8(e As Foxtable.ControlEventArgs)
        Dim str As String = e.Form.Controls("ComboBox4").value
        Select Case str
            Case "某天"
                e.Form.Controls("DateTimePicker3").Enabled = True
                e.Form.Controls("DateTimePicker4").Enabled = False
                e.Form.Controls("DateTimePicker4").value = Nothing
                e.Form.Controls("DateTimePicker3").value = Nothing
            Case "某段时间"
                e.Form.Controls("DateTimePicker3").Enabled = True
                e.Form.Controls("DateTimePicker4").Enabled = True
                e.Form.Controls("DateTimePicker4").value = Nothing
                e.Form.Controls("DateTimePicker3").value = Nothing

            Case Else
                e.Form.Controls("DateTimePicker3").Enabled = False
                e.Form.Controls("DateTimePicker4").Enabled = False

        End Select
        ' The date arithmetic matches the first period handler case by case. For example, 本季度 in
        ' month 5 gives day 1 of month 4 through the last day of month 6.
        Select Case str

            Case "今天"
                e.Form.Controls("DateTimePicker3").value = Date.Today
                e.Form.Controls("DateTimePicker4").value = Date.Today

            Case "昨天"
                e.Form.Controls("DateTimePicker3").value = Date.Today.AddDays(-1)
                e.Form.Controls("DateTimePicker4").value = Date.Today.AddDays(-1)

            Case "本周"
                e.Form.Controls("DateTimePicker3").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek)
                e.Form.Controls("DateTimePicker4").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek)

            Case "上周"
                e.Form.Controls("DateTimePicker3").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek - 7)
                e.Form.Controls("DateTimePicker4").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek - 7)

            Case "本月"
                e.Form.Controls("DateTimePicker3").value = Date.Today.AddDays(1 - Date.Today.Day)
                e.Form.Controls("DateTimePicker4").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(1).AddDays(-1)

            Case "上月"
                e.Form.Controls("DateTimePicker3").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(-1)
                e.Form.Controls("DateTimePicker4").value = Date.Today.AddDays(0 - Date.Today.Day)

            Case "本季度"
                Dim dtm As DateTime = New DateTime(Date.Today.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker3").value = dtm
                e.Form.Controls("DateTimePicker4").value = dtm.AddMonths(3).AddDays(-1)

            Case "上季度"
                Dim dtm As DateTime = New DateTime(Date.Today.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker3").value = dtm.AddMonths(-3)
                e.Form.Controls("DateTimePicker4").value = dtm.AddMonths(0).AddDays(-1)

            Case "近季度"
                e.Form.Controls("DateTimePicker3").value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker4").value = Date.Today

            Case "本年度"
                Dim dtm As DateTime = New DateTime(DateTime.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker3").value = dtm
                e.Form.Controls("DateTimePicker4").value = dtm.AddMonths(12).AddDays(-1)

            Case "上年度"
                e.Form.Controls("DateTimePicker4").value = Nothing
                Dim dtm As DateTime = New DateTime(DateTime.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker3").value = dtm
                e.Form.Controls("DateTimePicker4").value = dtm.AddMonths(12).AddDays(-1)

            Case "全部"
                e.Form.Controls("DateTimePicker4").value = Nothing
                e.Form.Controls("DateTimePicker3").value = Nothing

            ' As in the first handler, 某天 and 某段时间 stop here, so Button2 is clicked only for
            ' periods that set the pickers or for 全部.
            Case Else
                Exit Sub
        End Select


        e.Form.Controls("Button2").PerformClick
    End Sub

    ''' <summary>
    ''' Reads in-stock bills into 采购订单_Table3 (headers) and 采购订单_Table4 (lines), using ComboBox3,
    ''' ComboBox4 and DateTimePicker3/4.
    ''' </summary>
    Public Sub AUKSnPm8CedrvcPHa(e As Foxtable.ControlEventArgs)  '入库单
        Dim startTime As DateTime = DateTime.Now
        Dim account, filter, period, scm_form, contractField, captions, fieldKeys, datatype, result As String
        Dim accountRow As Foxtable.DataRow
        Dim rw As Foxtable.Row
        ' Label10 is the same label the other readers write to, so whichever read ran last sets
        ' its text.
        account = Forms("采购订单").Controls("ComboBox3").value
        Forms("采购订单").Controls("Label10").text = "正在读取【" & account & "】入库单,请稍等..."
        Application.DoEvents()
        period = Forms("采购订单").Controls("ComboBox4").value
        ' contractField is chosen here before the account set is checked. Account sets other than
        ' the two named ones use F_BHR_Base11.
        If account = "正式帐套" OrElse account = "金证集团2022" Then
            contractField = "F_BHR_BaseCGHTH.fname"
        Else
            contractField = "F_BHR_Base11.fname"
        End If
        ' The filter has the same three shapes as in the order reader, but uses DateTimePicker3
        ' and DateTimePicker4.
        If period = "某天" Then
            filter = "  FDate= '" & Forms("采购订单").Controls("DateTimePicker3").value & "'  "
        ElseIf period = "全部" Then
            filter = "  1=1  "
        Else
            filter = "  FDate>= '" & Forms("采购订单").Controls("DateTimePicker3").value & "' and FDate <= '" & Forms("采购订单").Controls("DateTimePicker4").value & "'   "
        End If
        ' The telretra condition is added before the account check, just as in the order reader.
        filter = filter & " and FPurchaseOrgId.fname like '%telretra%'  "
        If account = "" Then
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else
            ' The same lookup as in the order reader: the first K3CloudZT row whose ztmc matches
            ' the chosen account.
            accountRow = DataTables("K3CloudZT").Find("ztmc='" & account & "'", "", 0)
            If accountRow IsNot Nothing Then
                ' RadioButton3 decides header mode for this tab and controls SplitContainer4.
                If Forms("采购订单").Controls("RadioButton3").checked Then
                    Forms("采购订单").Controls("SplitContainer4").Panel2.Collapsed = False
                    scm_form = "STK_InStock"
                    ' The header list has 30 fields. contractField is the 18th and fills 采购合同号,
                    ' FText is the 19th and fills 采购订单号, and F_BHR_Base1 fills 事业部 here.
                    fieldKeys = "FID,FBillNo,FDocumentStatus,FDate,FPurchaseOrgId.fname,  FSupplierId.fname, FPurchaseDeptId.fname, FBase.fname ,FBase1.fname ,F_BHR_DDLB ,  FREMARK, F_TENU_Text1,F_TENU_Assistant1.FDataValue,F_TENU_Assistant.FDataValue ,F_TENU_Text ,    F_BHR_Base.fname ,F_BHR_Base1.fname,   " & contractField & " ,FText ,F_BHR_Text1 , F_BHR_Text ,FBillAmount ,FBillTaxAmount ,FBillAllAmount,FAPSTATUS ,  FCreatorId.FNAME ,FCreateDate ,FBusinessType,FBillAllAmount_LC,FBillTypeID.fname  "
                    captions = "FID,单据编号,单据状态,入库日期,采购组织,                 供应商,采购部门, 销售合同号,销售部门,订单类别,                                     备注, 项目订单号,订单类型,产品线,项目名称,                                                       客户,             事业部,               采购合同号, 采购订单号,办事处,      流程单据编号,  金额,税额,价税合计,应付状态,创建人,创建日期,业务类型,本位币价税合计,单据类型"
                    ' These are 30 codes. FID, the first, is typed I; 创建日期 (FCreateDate) is the
                    ' second D; and 本位币价税合计 is the last B before the final C.
                    datatype = "I,C,C,D,C,C,C,C,C,C,C,  C,C,C,C,C,C, C,C,C,C,B, B,B,C,C,D,C,B,C"
                    result = Functions.Execute("WEBAPI_read", accountRow("K3CloudZTID"), accountRow("K3CloudUSERNAME"), accountRow("K3CloudMM"), scm_form, fieldKeys, filter)
                    ' Both tables of this tab receive FID as their first column, which the order
                    ' tables do not have.
                    Functions.Execute("WEBAPI_analyze", "采购订单_Table3", captions, datatype, result)
                    Tables("采购订单_Table3").SetColVisibleWidth("单据编号|80|入库日期|80|供应商|80|采购合同号|80|价税合计|80|事业部|80|产品线|80|办事处|80|订单类型|80|项目订单号|80|项目名称|80|客户|80|流程单据编号|80|采购部门|80|销售部门|80|备注|80|创建人|80|创建日期|80|单据类型|80")
                    DataTables("采购订单_Table3").DataCols("价税合计").SetFormat("#,##0.00")
                    Tables("采购订单_Table3").AutoSizeCols(2)
                End If

                scm_form = "STK_InStock"
                ' The line list ends with a trailing comma, which joins it to the next chunk, and
                ' captions does the same. Both give 21 header fields followed by 34 entry fields,
                ' 55 in all.
                fieldKeys = "FID,FBillNo,FDocumentStatus,FDate,FPurchaseOrgId.fname,FSupplierId.fname,FPurchaseDeptId.fname,FBase.fname,FBase1.fname,F_BHR_DDLB,F_TENU_Text1,F_TENU_Assistant1.FDataValue,F_TENU_Assistant.FDataValue ,F_TENU_Text ,F_BHR_Base.fname ,F_BHR_Base1.fname,  " & contractField & " ,FText, F_BHR_Text1 ,F_BHR_Text,FBillTypeID.fname,  "
                fieldKeys = fieldKeys & " FMaterialId.fnumber, FStockId.fname,FMaterialName,FMaterialType,FUOM,FContractlNo,FMustQty,FRealQty ,FTaxPrice,FEntryTaxRate ,FEntryTaxAmount ,FAllAmount ,FBaseUnitID.FNAME,FAuxPropId ,FPOOrderNo ,FStockLocId ,FSRCBILLTYPEID ,FSRCBillNo,FINVOICEDQTY ,FBaseAPJoinQty ,FJOINEDQTY,FUNJOINQTY ,FJOINEDAMOUNT ,FUNJOINAMOUNT ,FFULLYJOINED,FJOINSTATUS,FPrice,FAmount ,FInvoicedJoinQty,FInvoicedStatus,FNote,FReturnJoinQty,FAPNotJoinQty,FInStockEntry_FEntryID"
                ' FREMARK is not in this line list, so 备注 in Table4 is the entry-level FNote.
                captions = " FID,单据编号,单据状态,入库日期,采购组织,供应商,采购部门, 销售合同号,销售部门,订单类别,项目订单号,  订单类型, 产品线,  项目名称,  客户, 事业部,  采购合同号, 采购订单号,  办事处,流程单据编号,单据类型,"
                captions = captions & "物料编码, 仓库, 物料名称 ,物料类别 , 规格型号, 合同单号, 应收数量,  实收数量,  含税单价, 税率, 税额,价税合计, 基本单位, 辅助属性,订单单号,仓位, 源单类型,  源单编号,已开票数量 ,关联应付数量,  已钩稽数量, 未钩稽数量,已钩稽金额,未钩稽金额,完全钩稽, 行钩稽状态 ,单价,金额  , 已开票关联数量,  开票结束状态,备注,退料关联数量,未关联应付数量,FEntryID"
                datatype = "I,C,C,D,C,C,C,C,C,C, C,C,C,C,C,C,C,C,C,C,C     ,C,C,C,C,C,C, I,I,B,B,B,B,C,C,C,C,C,C,I,I,I,I,B,B,C,C ,B,B,I,C,C,I,I,I "
                result = Functions.Execute("WEBAPI_read", accountRow("K3CloudZTID"), accountRow("K3CloudUSERNAME"), accountRow("K3CloudMM"), scm_form, fieldKeys, filter)
                ' As in the order reader, this line read always runs, so Table3 changes only in
                ' header mode.
                Functions.Execute("WEBAPI_analyze", "采购订单_Table4", captions, datatype, result)

                If Forms("采购订单").Controls("RadioButton3").checked Then
                    Tables("采购订单_Table4").SetColVisibleWidth("单据编号|80|入库日期|80|采购合同号|80|物料编码|120|物料名称|200|规格型号|150|实收数量|60|含税单价|60|价税合计|60|仓库|90|税率|80|单价|80|金额|80|备注|150|关联应付数量|80|未关联应付数量|90")
                    ' Links Table4 to the current Table3 row by 单据编号, as the order tab does.
                    rw = Tables("采购订单_Table3").Current
                    If rw IsNot Nothing Then
                        Tables("采购订单_Table4").Filter = "[单据编号]='" & rw("单据编号") & "'"
                    End If
                Else
                    ' Line mode collapses SplitContainer4's Panel2 and widens Table4 with header
                    ' columns such as 事业部, 客户, 供应商 and 流程单据编号.
                    Forms("采购订单").Controls("SplitContainer4").Panel2.Collapsed = True
                    Tables("采购订单_Table4").SetColVisibleWidth("单据编号|80|入库日期|80|采购合同号|80|事业部|80|产品线|80|办事处|80|订单类型|80|项目订单号|80|项目名称|80|客户|80|物料编码|120|物料名称|200|规格型号|150|实收数量|60|含税单价|60|价税合计|60|仓库|90|税率|80|单价|80|金额|80|备注|150|关联应付数量|80|未关联应付数量|90|供应商|80|流程单据编号|80")
                End If
                ' Formats are applied after the refill because WEBAPI_analyze rebuilds the table's
                ' columns.
                DataTables("采购订单_Table4").DataCols("含税单价").SetFormat("#,##0.00")
                DataTables("采购订单_Table4").DataCols("价税合计").SetFormat("#,##0.00")
                Tables("采购订单_Table4").AutoSizeCols(2)
                Dim endtime As DateTime = DateTime.Now
                Dim time1 = endtime - startTime
                ' The elapsed time shown covers both the optional header read and the line read.
                Forms("采购订单").Controls("Label10").text = "耗时:" & time1.TotalSeconds & "秒"
            Else
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If
        ' Resets the status bar on every path, whatever the outcome of the read.
        RibbonMenu.StatusBar.Reset()
    End Sub
    Public Sub Aa6A36UcKHkjyvnXB(e As Foxtable.ControlEventArgs)
        ' Clicks Button2, the button the ComboBox4 period handler clicks.
        e.Form.Controls("Button2").PerformClick
    End Sub

    Public Sub Ar48IbBY7fOZJyJr1(e As Foxtable.ControlEventArgs)
        ' Clicks Button2, the button the ComboBox4 period handler clicks.
        e.Form.Controls("Button2").PerformClick
    End Sub
    Public Sub AMRq2G9pRPP37Bz6A(e As Foxtable.ControlEventArgs)  '采购订单-采购发票
        e.Sender.ComboList = DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")
    End Sub

    Public Sub An2BY0EGMZbvERvuc(e As Foxtable.ControlEventArgs)
        ' Same two-pass handler again, driven by ComboBox6 and DateTimePicker5/6, finishing with a
        ' click on Button3.
        Dim str As String = e.Form.Controls("ComboBox6").value
        Select Case str
            Case "某天"
                e.Form.Controls("DateTimePicker5").Enabled = True
                e.Form.Controls("DateTimePicker6").Enabled = False
                e.Form.Controls("DateTimePicker6").value = Nothing
                e.Form.Controls("DateTimePicker5").value = Nothing
            Case "某段时间"
                e.Form.Controls("DateTimePicker5").Enabled = True
                e.Form.Controls("DateTimePicker6").Enabled = True
                e.Form.Controls("DateTimePicker6").value = Nothing
                e.Form.Controls("DateTimePicker5").value = Nothing

            Case Else
                e.Form.Controls("DateTimePicker5").Enabled = False
                e.Form.Controls("DateTimePicker6").Enabled = False

        End Select
        ' For 上年度, the start is day 1 of month 1 of the previous year and the end is twelve months
        ' later minus one day.
        Select Case str

            Case "今天"
                e.Form.Controls("DateTimePicker5").value = Date.Today
                e.Form.Controls("DateTimePicker6").value = Date.Today

            Case "昨天"
                e.Form.Controls("DateTimePicker5").value = Date.Today.AddDays(-1)
                e.Form.Controls("DateTimePicker6").value = Date.Today.AddDays(-1)

            Case "本周"
                e.Form.Controls("DateTimePicker5").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek)
                e.Form.Controls("DateTimePicker6").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek)

            Case "上周"
                e.Form.Controls("DateTimePicker5").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek - 7)
                e.Form.Controls("DateTimePicker6").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek - 7)

            Case "本月"
                e.Form.Controls("DateTimePicker5").value = Date.Today.AddDays(1 - Date.Today.Day)
                e.Form.Controls("DateTimePicker6").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(1).AddDays(-1)

            Case "上月"
                e.Form.Controls("DateTimePicker5").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(-1)
                e.Form.Controls("DateTimePicker6").value = Date.Today.AddDays(0 - Date.Today.Day)

            Case "本季度"
                Dim dtm As DateTime = New DateTime(Date.Today.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker5").value = dtm
                e.Form.Controls("DateTimePicker6").value = dtm.AddMonths(3).AddDays(-1)

            Case "上季度"
                Dim dtm As DateTime = New DateTime(Date.Today.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker5").value = dtm.AddMonths(-3)
                e.Form.Controls("DateTimePicker6").value = dtm.AddMonths(0).AddDays(-1)

            Case "近季度"
                e.Form.Controls("DateTimePicker5").value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker6").value = Date.Today

            Case "本年度"
                Dim dtm As DateTime = New DateTime(DateTime.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker5").value = dtm
                e.Form.Controls("DateTimePicker6").value = dtm.AddMonths(12).AddDays(-1)

            Case "上年度"
                e.Form.Controls("DateTimePicker6").value = Nothing
                Dim dtm As DateTime = New DateTime(DateTime.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker5").value = dtm
                e.Form.Controls("DateTimePicker6").value = dtm.AddMonths(12).AddDays(-1)

            Case "全部"
                e.Form.Controls("DateTimePicker6").value = Nothing
                e.Form.Controls("DateTimePicker5").value = Nothing

            Case Else
                Exit Sub
        End Select


        ' Reached only when a case above set the pickers, or for 全部.
        e.Form.Controls("Button3").PerformClick
    End Sub

    ''' <summary>
    ''' Reads payables (AP_Payable) into 采购订单_Table5 and _Table6. The form name, radio button, split
    ''' container and table names are held in variables so the body matches the payment-bill reader
    ''' below.
    ''' </summary>
    Public Sub AARbQyJhyG1dhBi22(e As Foxtable.ControlEventArgs)
        Dim startTime As DateTime = DateTime.Now
        Dim account, filter, pubtitle, formTitle, headerRadio, period, table1, table2, splitContainer As String
        Dim formname, fieldKeys, captions, datatype, result As String
        Dim startDate, endDate As DateTime
        Dim accountRow As Foxtable.DataRow
        Dim rw As Foxtable.Row
        ' pubtitle names both the form that supplies the controls and the prefix of the two table
        ' names.
        pubtitle = "采购订单"
        formTitle = "应付单"
        account = Forms(pubtitle).Controls("ComboBox5").value
        period = Forms(pubtitle).Controls("ComboBox6").value
        ' These are held as DateTime, so an empty picker puts the default DateTime value into the
        ' filter text, not the empty string the first two readers produce.
        startDate = Forms(pubtitle).Controls("DateTimePicker5").value
        endDate = Forms(pubtitle).Controls("DateTimePicker6").value
        ' headerRadio, splitContainer, table1 and table2 are the only names that differ from the
        ' payment-bill reader's setup, apart from the combo and picker controls.
        headerRadio = "RadioButton5"
        splitContainer = "SplitContainer6"
        table1 = pubtitle & "_Table5"
        table2 = pubtitle & "_Table6"
        Forms(pubtitle).Controls("Label10").text = "正在读取【" & account & "】" & formTitle & ",请稍等..."
        Application.DoEvents()
        ' Builds the same three filter shapes as before, from the DateTime variables rather than
        ' straight from the controls.
        If period = "某天" Then
            filter = "  FDate= '" & startDate & "'  "
        ElseIf period = "全部" Then
            filter = "  1=1  "
        Else
            filter = "  FDate>= '" & startDate & "' and FDate <= '" & endDate & "'   "
        End If
        If account = "" Then
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else
            accountRow = DataTables("K3CloudZT").Find("ztmc='" & account & "'", "", 0)
            If accountRow IsNot Nothing Then
                ' Here the telretra condition is added only after the account row is found. Both
                ' earlier exits show a message box and read nothing, so the filter is unused on
                ' those paths.
                filter = filter & " and FPURCHASEORGID.fname like '%telretra%'  "

                '主单
                If Forms(pubtitle).Controls(headerRadio).checked Then
                    Forms(pubtitle).Controls(splitContainer).Panel2.Collapsed = False
                    formname = "AP_Payable"
                    ' The header list has 27 fields and always uses F_BHR_BaseCGHTH for 采购合同号;
                    ' this reader has no per-account choice.
                    fieldKeys = "FID,FBillNo,FDOCUMENTSTATUS,FDATE,FBillTypeID,FALLAMOUNTFOR,FSUPPLIERID.fname,FPURCHASEORGID.fname,FBUSINESSTYPE,FPURCHASEDEPTID.fname,FSourceBillType,FINSTOCKBUSTYPE,FMRBBUSTYPE, FAP_Remark,FRedBlue,FBase.fname, FBase1.fname,FText,    F_BHR_DDLB,FCorrespondOrgId.fname,F_TENU_Assistant.FDataValue,F_TENU_Assistant1,F_BHR_Text, F_BHR_Text1,F_BHR_Base.fname,F_BHR_BaseCGHTH.fname, F_BHR_Text11"
                    ' In the header table, F_BHR_Text1 is named 发票号码, and the width list below
                    ' refers to it by that name.
                    captions = "FID,单据编号,单据状态,     业务日期,单据类型,价税合计,       供应商,          采购组织,            业务类型,     采购部门,             源单类型,      入库单业务类型, 退料单业务类型,备注,     红蓝字,  销售合同号,   销售部门,  采购订单号,订单类别,  对应组织,              产品线,                     订单类型,         流程单据编号,发票号码,  事业部,          采购合同号,            办事处"
                    ' FRedBlue (红蓝字) is typed I, and FALLAMOUNTFOR (价税合计) is the only B in the
                    ' header.
                    datatype = "I,C,C,D,C,B,C,C,C,C,C,C,C,C,I,C,C,C,C,C,C,C,C,C,C,C,C"

                    result = Functions.Execute("WEBAPI_read", accountRow("K3CloudZTID"), accountRow("K3CloudUSERNAME"), accountRow("K3CloudMM"), formname, fieldKeys, filter)
                    Functions.Execute("WEBAPI_analyze", table1, captions, datatype, result)
                    Tables(table1).SetColVisibleWidth("单据编号|80|业务日期|80|供应商|80|采购合同号|80|价税合计|80|发票号码|90|事业部|80|产品线|80|办事处|80|订单类型|80|项目订单号|80|项目名称|80|客户|80|流程单据编号|80|采购部门|80|销售部门|80|备注|80")
                    DataTables(table1).DataCols("价税合计").SetFormat("#,##0.00")
                    Tables(table1).AutoSizeCols(2)
                End If
                formname = "AP_Payable"
                ' The line list starts with the same 27 header fields, and the four appended
                ' chunks bring it to 65 fields.
                fieldKeys = "FID,FBillNo,FDOCUMENTSTATUS,FDATE,FBillTypeID,FALLAMOUNTFOR,FSUPPLIERID.fname,FPURCHASEORGID.fname,FBUSINESSTYPE,FPURCHASEDEPTID.fname,FSourceBillType,FINSTOCKBUSTYPE,FMRBBUSTYPE,FAP_Remark,FRedBlue,FBase.fname,FBase1.fname,FText,F_BHR_DDLB,FCorrespondOrgId.fname,F_TENU_Assistant.FDataValue,F_TENU_Assistant1,F_BHR_Text,F_BHR_Text1,F_BHR_Base.fname, F_BHR_BaseCGHTH.fname,  F_BHR_Text11"
                fieldKeys = fieldKeys & ",FMATERIALID.fnumber,FMaterialName,FModel,FMaterialType,FPrice,FTaxPrice,FPriceQty,FNoTaxAmountFor_D,FEntryTaxRate,FTAXAMOUNTFOR_D"
                fieldKeys = fieldKeys & ",FALLAMOUNTFOR_D,FComment,FIVALLAMOUNTFOR,FORDERNUMBER,FSOURCETYPE,FSourceBillNo,FBUYIVQTY, FOPENQTY_D,FHadMatchAmountFor, FBizBillNo"
                fieldKeys = fieldKeys & ",FBizFormId,FOrderEntryID,FORDERENTRYSEQ,FSRCROWID,FPAYMENTAMOUNT,FISINVOICEALLARRIVED,FNORECEIVEAMOUNT,FNOINVOICEAMOUNT,FNOINVOICEQTY,FRecInv"
                fieldKeys = fieldKeys & ",FRecInvCode,FRecInvNumber,FRecInvSaleName,FRecInvOpenDate,FRecInvAmount,FRecInvTaxAmount,FRecInvAllAmount,FEntityDetail_FEntryID"
                ' In the line table, the header's F_BHR_Text1 is named 发票号码0 and FALLAMOUNTFOR is
                ' named 总价税合计. The entry fields FRecInvNumber and FALLAMOUNTFOR_D then take 发票号码
                ' and 价税合计 without sharing a name.
                captions = "FID,单据编号,单据状态,业务日期,单据类型,总价税合计,供应商,采购组织, 业务类型,采购部门, 源单类型, 入库单业务类型, 退料单业务类型,备注,红蓝字, 销售合同号,销售部门,采购订单号,订单类别,对应组织,产品线,订单类型,流程单据编号,发票号码0,事业部,采购合同号,办事处"
                captions = captions & ",物料编码,物料名称,规格型号,物料类别,单价,含税单价,计价数量,不含税金额,税率,税额"
                captions = captions & ",价税合计,产品备注,采购发票价税合计,金蝶采购订单号,金蝶源单类型,金蝶源单编号,采购发票数量,已开票核销数量,已开票金额,业务单据编号"
                captions = captions & ",业务单据名称,采购订单明细内码,采购订单行号,源单行内码,已结算金额,已完全到票,未结算金额,未开票核销金额,未开票核销数量,收票单"
                captions = captions & ",发票代码,发票号码,销售方名称,开票日期,发票不含税金额,发票税额,发票价税合计,FEntryID"
                ' The first 27 codes match the header fields. Each appended chunk then matches the
                ' fieldKeys and captions chunk of the same size (10, 10, 10 and 8), 65 in all.
                datatype = "I,C,C,D,C,B,C,C,C,C,C,C,C,C,I,C,C,C,C,C,C,C,C,C,C,C,C"
                datatype = datatype & ",C,C,C,C,B,B,I,B,B,B"
                datatype = datatype & ",B,C,B,C,C,C,I,I,B,C"
                datatype = datatype & ",C,I,I,I,B,B,B,B,I,C"
                datatype = datatype & ",C,C,C,D,B,B,B,I"
                result = Functions.Execute("WEBAPI_read", accountRow("K3CloudZTID"), accountRow("K3CloudUSERNAME"), accountRow("K3CloudMM"), formname, fieldKeys, filter)
                ' Table6 is refilled in both modes; Table5 only when RadioButton5 is checked.
                Functions.Execute("WEBAPI_analyze", table2, captions, datatype, result)

                If Forms(pubtitle).Controls(headerRadio).checked Then
                    ' In Table6, 发票号码 and 发票代码 are the received-invoice fields, not the header's
                    ' F_BHR_Text1.
                    Tables(table2).SetColVisibleWidth("单据编号|80|业务日期|80|采购合同号|80|物料编码|120|物料名称|200|规格型号|150|计价数量|60|含税单价|60|价税合计|60|税率|80|单价|80|税额|80|不含税金额|80|产品备注|150|发票号码|90|发票代码|90|采购发票数量|80|未开票核销数量|80")
                    ' Links Table6 to the current Table5 row by 单据编号, as the other tabs do.
                    rw = Tables(table1).Current
                    If rw IsNot Nothing Then
                        Tables(table2).Filter = "[单据编号]='" & rw("单据编号") & "'"
                    End If
                Else
                    Forms(pubtitle).Controls(splitContainer).Panel2.Collapsed = True
                    ' Line mode collapses SplitContainer6's Panel2 and shows header context
                    ' columns alongside the invoice and quantity columns.
                    Tables(table2).SetColVisibleWidth("单据编号|80|业务日期|80|供应商|80|采购合同号|80|事业部|80|产品线|80|办事处|80|订单类型|80|项目订单号|80|项目名称|80|客户|80|流程单据编号|80|物料编码|120|物料名称|200|规格型号|150|计价数量|60|含税单价|60|价税合计|60|税率|80|单价|80|税额|80|不含税金额|80|产品备注|150|发票号码|90|发票代码|90|采购发票数量|80|已开票核销数量|80|未开票核销数量|80")
                End If
                DataTables(table2).DataCols("含税单价").SetFormat("#,##0.00")
                ' In Table6, 价税合计 is the entry amount FALLAMOUNTFOR_D, not the header total.
                DataTables(table2).DataCols("价税合计").SetFormat("#,##0.00")
                Tables(table2).AutoSizeCols(2)
                Dim endtime As DateTime = DateTime.Now
                ' The elapsed time covers the optional header read and the line read together.
                Dim time1 = endtime - startTime
                Forms(pubtitle).Controls("Label10").text = "耗时:" & time1.TotalSeconds & "秒"
            Else
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If

        RibbonMenu.StatusBar.Reset()
    End Sub
    Public Sub AJUl2vSHPm7X93dpY(e As Foxtable.ControlEventArgs)
        ' Clicks Button3, the button the ComboBox6 period handler clicks.
        e.Form.Controls("Button3").PerformClick
    End Sub

    Public Sub An98h4jGowNJTlcqY(e As Foxtable.ControlEventArgs)
        ' Clicks Button3, the button the ComboBox6 period handler clicks.
        e.Form.Controls("Button3").PerformClick
    End Sub
    Public Sub AlZZlZP4J6jD7Jmrs(e As Foxtable.ControlEventArgs) '采购订单付款单
        e.Sender.ComboList = DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")
    End Sub

    Public Sub AQGDhQ6uucgnbGjOM(e As Foxtable.ControlEventArgs)
        ' Same two-pass handler for the fourth tab, driven by ComboBox8 and DateTimePicker7/8 and
        ' clicking Button4.
        Dim str As String = e.Form.Controls("ComboBox8").value
        Select Case str
            Case "某天"
                e.Form.Controls("DateTimePicker7").Enabled = True
                e.Form.Controls("DateTimePicker8").Enabled = False
                e.Form.Controls("DateTimePicker8").value = Nothing
                e.Form.Controls("DateTimePicker7").value = Nothing
            Case "某段时间"
                e.Form.Controls("DateTimePicker7").Enabled = True
                e.Form.Controls("DateTimePicker8").Enabled = True
                e.Form.Controls("DateTimePicker8").value = Nothing
                e.Form.Controls("DateTimePicker7").value = Nothing

            Case Else
                e.Form.Controls("DateTimePicker7").Enabled = False
                e.Form.Controls("DateTimePicker8").Enabled = False

        End Select
        Select Case str

            Case "今天"
                e.Form.Controls("DateTimePicker7").value = Date.Today
                e.Form.Controls("DateTimePicker8").value = Date.Today

            Case "昨天"
                e.Form.Controls("DateTimePicker7").value = Date.Today.AddDays(-1)
                e.Form.Controls("DateTimePicker8").value = Date.Today.AddDays(-1)

            Case "本周"
                e.Form.Controls("DateTimePicker7").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek)
                e.Form.Controls("DateTimePicker8").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek)

            Case "上周"
                e.Form.Controls("DateTimePicker7").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek - 7)
                e.Form.Controls("DateTimePicker8").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek - 7)

            Case "本月"
                e.Form.Controls("DateTimePicker7").value = Date.Today.AddDays(1 - Date.Today.Day)
                e.Form.Controls("DateTimePicker8").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(1).AddDays(-1)

            Case "上月"
                e.Form.Controls("DateTimePicker7").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(-1)
                e.Form.Controls("DateTimePicker8").value = Date.Today.AddDays(0 - Date.Today.Day)

            ' For month 11, Floor(10/3) = 3, so the quarter starts on day 1 of month 10 and ends
            ' on the last day of month 12.
            Case "本季度"
                Dim dtm As DateTime = New DateTime(Date.Today.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker7").value = dtm
                e.Form.Controls("DateTimePicker8").value = dtm.AddMonths(3).AddDays(-1)

            Case "上季度"
                Dim dtm As DateTime = New DateTime(Date.Today.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker7").value = dtm.AddMonths(-3)
                e.Form.Controls("DateTimePicker8").value = dtm.AddMonths(0).AddDays(-1)

            Case "近季度"
                e.Form.Controls("DateTimePicker7").value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker8").value = Date.Today

            Case "本年度"
                Dim dtm As DateTime = New DateTime(DateTime.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker7").value = dtm
                e.Form.Controls("DateTimePicker8").value = dtm.AddMonths(12).AddDays(-1)

            Case "上年度"
                e.Form.Controls("DateTimePicker8").value = Nothing
                Dim dtm As DateTime = New DateTime(DateTime.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker7").value = dtm
                e.Form.Controls("DateTimePicker8").value = dtm.AddMonths(12).AddDays(-1)

            Case "全部"
                e.Form.Controls("DateTimePicker8").value = Nothing
                e.Form.Controls("DateTimePicker7").value = Nothing

            Case Else
                Exit Sub
        End Select


        ' Triggers the payment-bill read with the dates just set.
        e.Form.Controls("Button4").PerformClick
    End Sub

    ''' <summary>
    ''' Reads payment bills (AP_PAYBILL) into 采购订单_Table7 and _Table8, with the same variable-driven
    ''' layout as the payable reader.
    ''' </summary>
    Public Sub AHS1BFu8ryG0PyLGk(e As Foxtable.ControlEventArgs)
        Dim startTime As DateTime = DateTime.Now
        Dim account, filter, pubtitle, formTitle, headerRadio, period, table1, table2, splitContainer As String
        Dim formname, fieldKeys, captions, datatype, result As String
        Dim startDate, endDate As DateTime
        Dim accountRow As Foxtable.DataRow
        Dim rw As Foxtable.Row
        pubtitle = "采购订单"
        formTitle = "付款单"
        account = Forms(pubtitle).Controls("ComboBox7").value
        period = Forms(pubtitle).Controls("ComboBox8").value
        ' These are DateTime variables, as in the payable reader, so the filter text is built from
        ' DateTime values here as well.
        startDate = Forms(pubtitle).Controls("DateTimePicker7").value
        endDate = Forms(pubtitle).Controls("DateTimePicker8").value
        headerRadio = "RadioButton7"
        splitContainer = "SplitContainer8"
        table1 = pubtitle & "_Table7"
        table2 = pubtitle & "_Table8"
        Forms(pubtitle).Controls("Label10").text = "正在读取【" & account & "】" & formTitle & ",请稍等..."
        Application.DoEvents()
        ' Builds the same three filter shapes from startDate and endDate.
        If period = "某天" Then
            filter = "  FDate= '" & startDate & "'  "
        ElseIf period = "全部" Then
            filter = "  1=1  "
        Else
            filter = "  FDate>= '" & startDate & "' and FDate <= '" & endDate & "'   "
        End If
        ' Unlike the payable reader, this adds the telretra condition before the account check, as
        ' the first two readers do.
        filter = filter & " and FPURCHASEORGID.fname like '%telretra%'  "
        If account = "" Then
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else
            accountRow = DataTables("K3CloudZT").Find("ztmc='" & account & "'", "", 0)
            If accountRow IsNot Nothing Then
                '主单
                If Forms(pubtitle).Controls(headerRadio).checked Then
                    Forms(pubtitle).Controls(splitContainer).Panel2.Collapsed = False
                    formname = "AP_PAYBILL"
                    ' The header list has 30 fields. FDATE is the fifth here rather than the
                    ' fourth, so the D code sits at position 5 in the type list.
                    fieldKeys = "FID, FBillNo,FDOCUMENTSTATUS, FPURCHASEORGID.FNAME,FDATE,FWRITTENOFFSTATUS,FBillTypeID,FPURCHASEDEPTID.fname,FCONTACTUNITTYPE,FCONTACTUNIT.FNAME,FRECTUNITTYPE,FRECTUNIT.FNAME,FBUSINESSTYPE,FDepartment.FNAME,FPAYORGID.FNAME,FPAYAMOUNTFOR,FMatchMethodID,FREALPAY,FREMARK,FWBSETTLENO,FBase,FBase1.fname,FText,F_QQQ_Assistant,F_TENU_Assistant ,F_BHR_Text,F_BHR_BaseCGHTH,F_TENU_Assistant1.FNUMBER,F_BHR_Base,F_BHR_Text11"
                    captions = "实体主键,单据编号,单据状态,采购组织,业务日期,核销状态,单据类型,采购部门,往来单位类型,往来单位,收款单位类型,收款单位,业务类型,部门,付款组织,总付款金额,核销方式,实报实付,备注,流水号,销售合同号,销售部门,采购订单号,筹资项目,产品线,流程单据编号,采购合同号,订单类型,事业部,办事处"
                    ' There are 30 codes. 总付款金额 (FPAYAMOUNTFOR) and 实报实付 (FREALPAY) are the two B
                    ' codes, and everything after FDATE is C apart from them.
                    datatype = "I,C,C,C,D,C,C,C,C,C,C,C,C,C,C,B,C,B,C,C, C,C,C,C,C,C,C,C,C,C"
                    result = Functions.Execute("WEBAPI_read", accountRow("K3CloudZTID"), accountRow("K3CloudUSERNAME"), accountRow("K3CloudMM"), formname, fieldKeys, filter)
                    Functions.Execute("WEBAPI_analyze", table1, captions, datatype, result)
                    Tables(table1).SetColVisibleWidth("单据编号|80|业务日期|80|收款单位|80|总付款金额|80|采购订单号|90|采购合同号|90|事业部|80|产品线|80|办事处|80|订单类型|80|流程单据编号|80|采购部门|80|销售部门|80|备注|80|付款组织|80|销售合同号|90")
                    DataTables(table1).DataCols("总付款金额").SetFormat("#,##0.00")
                    Tables(table1).AutoSizeCols(2)
                End If
                formname = "AP_PAYBILL"
                fieldKeys = "FID, FBillNo,FDOCUMENTSTATUS, FPURCHASEORGID.FNAME,FDATE,FWRITTENOFFSTATUS,FBillTypeID,FPURCHASEDEPTID.fname,FCONTACTUNITTYPE,FCONTACTUNIT.FNAME,FRECTUNITTYPE,FRECTUNIT.FNAME,FBUSINESSTYPE,FDepartment.FNAME,FPAYORGID.FNAME,FPAYAMOUNTFOR,FMatchMethodID,FREALPAY,FREMARK,FWBSETTLENO,FBase,FBase1.fname,FText,F_QQQ_Assistant,F_TENU_Assistant ,F_BHR_Text,F_BHR_BaseCGHTH,F_TENU_Assistant1.FNUMBER,F_BHR_Base,F_BHR_Text11"
                ' Adds 16 entry fields to the 30 header fields, 46 in all. captions and datatype
                ' each add 16 matching entries.
                fieldKeys = fieldKeys & ",FSETTLETYPEID,FSETTLEPAYAMOUNTFOR,FSETTLEDISTAMOUNTFOR,FPURPOSEID.fname,FRefundAmount,FPAYAMOUNTFOR_E,FMATERIALID,FMATERIALNAME,FPURCHASEORDERNO, FRuZhangType,FPayType,FPRICE, FQTY,FREFUNDQTY,FTaxAmt,FNOTVERIFICATEAMOUNT"
                captions = "实体主键,单据编号,单据状态,采购组织,业务日期,核销状态,单据类型,采购部门,往来单位类型,往来单位,收款单位类型,收款单位,业务类型,部门,付款组织,总付款金额,核销方式,实报实付,备注,流水号,销售合同号,销售部门,采购订单号,筹资项目,产品线,流程单据编号,采购合同号,订单类型,事业部,办事处"
                ' The entry-level FPURCHASEORDERNO is named 采购订单号1 because the header's FText
                ' already takes 采购订单号.
                captions = captions & ",结算方式,折后金额,现金折扣,付款用途,退款关联金额,付款金额,物料编码,物料名称,采购订单号1,入账类型,支付类型,含税单价,数量, 退款关联数量,税额,未核销金额"
                datatype = "I,C,C,C,D,C,C,C,C,C,C,C,C,C,C,B,C,B,C,C, C,C,C,C,C,C,C,C,C,C"
                datatype = datatype & ",C,B,B,C,B,B,C,C,C,C,C,B,I,I,B,B"
                result = Functions.Execute("WEBAPI_read", accountRow("K3CloudZTID"), accountRow("K3CloudUSERNAME"), accountRow("K3CloudMM"), formname, fieldKeys, filter)
                Functions.Execute("WEBAPI_analyze", table2, captions, datatype, result)

                If Forms(pubtitle).Controls(headerRadio).checked Then
                    Tables(table2).SetColVisibleWidth("单据编号|80|业务日期|80|物料编码|120|物料名称|200|规格型号|150|数量|80|退货关联数量|80|付款金额|90|折后金额|90|付款用途|90|支付类型|90|备注|80 ")
                    ' Links Table8 to the current Table7 row by 单据编号, as the other tabs do.
                    rw = Tables(table1).Current
                    If rw IsNot Nothing Then
                        Tables(table2).Filter = "[单据编号]='" & rw("单据编号") & "'"
                    End If
                Else
                    ' Line mode collapses SplitContainer8's Panel2 and widens Table8 with header
                    ' columns such as 收款单位, 总付款金额 and 采购合同号.
                    Forms(pubtitle).Controls(splitContainer).Panel2.Collapsed = True
                    Tables(table2).SetColVisibleWidth("单据编号|80|业务日期|80|收款单位|80|总付款金额|80|采购订单号|90|采购合同号|90|事业部|80|产品线|80|办事处|80|订单类型|80|付款组织|80|销售合同号|90|物料编码|120|物料名称|200|规格型号|150|数量|80|退货关联数量|80|付款金额|90|折后金额|90|付款用途|90|支付类型|90|流程单据编号|80|采购部门|80|销售部门|80|备注|80")
                End If
                DataTables(table2).DataCols("付款金额").SetFormat("#,##0.00")
                DataTables(table2).DataCols("折后金额").SetFormat("#,##0.00")
                ' 总付款金额 is formatted in Table8 as well, because the line table repeats every
                ' header column.
                DataTables(table2).DataCols("总付款金额").SetFormat("#,##0.00")
                Tables(table2).AutoSizeCols(2)
                Dim endtime As DateTime = DateTime.Now
                ' The elapsed time shown covers both reads of this tab.
                Dim time1 = endtime - startTime
                Forms(pubtitle).Controls("Label10").text = "耗时:" & time1.TotalSeconds & "秒"
            Else
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If

        ' Runs on every path, including the empty-account and unknown-account exits.
        RibbonMenu.StatusBar.Reset()
    End Sub

    Public Sub Aa8AUh4uQX7W6wnUl(e As Foxtable.ControlEventArgs)
        ' Clicks Button4, the button the ComboBox8 period handler clicks.
        e.Form.Controls("Button4").PerformClick
    End Sub

    Public Sub AOjhz1sOExTAvsYyo(e As Foxtable.ControlEventArgs)
        ' Clicks Button4, the button the ComboBox8 period handler clicks.
        e.Form.Controls("Button4").PerformClick
    End Sub
End Module
