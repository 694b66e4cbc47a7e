' Loads four kinds of documents from a remote web API into grids on the 销售订单 form: sale orders
' (SAL_SaleOrder), outbound stock bills (SAL_OUTSTOCK), receivables (AR_receivable) and receipts
' (AR_RECEIVEBILL). Each kind has its own numbered set of controls: ComboBox1/2 with
' DateTimePicker1/2 and Button1, then 3/4 with Button2, 5/6 with Button3, and 7/8 with Button4. A
' period combo's change handler fills or clears that group's two pickers and then clicks the
' group's button, and several small handlers only click it, so a reload always ends in a button
' click. Each loader builds a filter text, finds the account row in K3CloudZT by name, passes its
' values and a field list to WEBAPI_read, and hands the returned text to WEBAPI_analyze together
' with a caption list and a type list for the target table. In header mode a header table is
' loaded first and the line table is filtered to the header's current bill; all loaders share
' Label10 for progress and elapsed time.
Option Compare Text
Imports Foxtable
Imports System.Windows.Forms

''' <summary>
''' Option Compare Text makes every VB = comparison of strings in this module case-insensitive,
''' which applies to the period and account checks below; the filter texts passed to Find and Filter
''' are plain strings evaluated by the library, not by this option.
''' </summary>
Public Module UserCode
    ''' <summary>
    ''' Runs on a form event and refills all eight grid tables, 销售订单_Table1 through 销售订单_Table8,
    ''' which are the same tables the four loaders below fill in header and line pairs (1-2, 3-4,
    ''' 5-6, 7-8).
    ''' </summary>
    Sub AUtQ4xZI2kXFHsnmO(ByVal e As Foxtable.FormEventArgs)

        ' The query returns a single column aliased 请刷新 from {列属性}, limited by a literal value in
        ' the WHERE clause; every table gets this same result, so each grid shows only that one
        ' column until its loader replaces the contents.
        Dim s As String = " select C AS 请刷新  from {列属性} where C='-1ewrw322##3-'  "

        ' i runs from 1 to 8 inclusive and supplies the suffix of each table name; adding a ninth
        ' table would also mean raising this bound.
        For i As Int32 = 1 To 8

            OO_00oOO.Tables("销售订单_Table" & i).Fill(s, True)
            ' The text uses column|width pairs, so the lone 请刷新 column becomes visible at width
            ' 160; the loaders below use the same call with longer lists to choose which columns
            ' are shown.
            OO_00oOO.Tables("销售订单_Table" & i).SetColVisibleWidth("请刷新|160")

        Next


    End Sub
    ''' <summary>
    ''' Clicks Button1 instead of repeating its logic, so the sale-order reload is changed in one
    ''' place; the next handler does the same.
    ''' </summary>
    Sub ASCouxTu2Q7qcPibC(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button1").PerformClick

    End Sub
    Sub APikXIs8b3XGjDTGS(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button1").PerformClick
    End Sub
    ''' <summary>
    ''' Reads sale orders for the account picked in ComboBox1 and the period in ComboBox2. Bill
    ''' headers go into 销售订单_Table1 only when RadioButton1 is checked, and header-plus-entry rows go
    ''' into 销售订单_Table2 every time; both reads use one filter, so the two tables cover the same
    ''' bills.
    ''' </summary>
    Sub ArLanppc0SpHaoNBT(ByVal e As Foxtable.ControlEventArgs)
        ' s5 holds the form ID passed to WEBAPI_read, f1 the API field keys, f2 the matching
        ' column captions, f3 the matching type letters, and s1 the String the read returns for
        ' WEBAPI_analyze.
        Dim s1, s5, f1, f2, f3 As String


        ' Start time for the elapsed-seconds figure written to Label10 at the end; the figure
        ' covers both web reads and all grid formatting.
        Dim time1 As DateTime = DateTime.Now
        Dim account As String = OO_00oOO.Forms("销售订单").Controls("ComboBox1").value
        ' The progress text is shown before the account is checked, so with an empty account the
        ' label still shows this text after the warning box.
        OO_00oOO.Forms("销售订单").Controls("Label10").text = "正在读取【" & account & "】销售订单,请稍等..."
        ' DoEvents lets the label repaint now; without it the form would keep showing the old text
        ' until the blocking web calls return.
        Application.DoEvents()
        Dim period As String
        period = OO_00oOO.Forms("销售订单").Controls("ComboBox2").value


        Dim filter As String
        ' Only 某天 uses a single date and 全部 (both pickers empty) no date at all. Every other
        ' choice filters inclusively from DateTimePicker1 to DateTimePicker2. The picker values
        ' are joined in as text, so the date format is whatever their string form gives.
        If period = "某天" Then

            ' For 某天 only DateTimePicker1 is read; the period handler disables and clears
            ' DateTimePicker2 in that mode.
            filter = "  FDate= '" & OO_00oOO.Forms("销售订单").Controls("DateTimePicker1").value & "'  "
        ElseIf period = "全部" Then
            ' 1=1 is always true, so the " and ..." clause appended next still forms a valid
            ' expression when no date limit applies.
            filter = "  1=1  "
        Else
            ' Inclusive range. For 本月, for example, the period handler sets the 1st and the
            ' month's last day, giving FDate >= first day and FDate <= last day.
            filter = "  FDate>= '" & OO_00oOO.Forms("销售订单").Controls("DateTimePicker1").value & "' and FDate <= '" & OO_00oOO.Forms("销售订单").Controls("DateTimePicker2").value & "'   "
        End If


        ' Appended in every branch, 全部 included, so each read is also limited to sale
        ' organisations whose name matches the like pattern; the header read and the line read
        ' both get this clause.
        filter = filter & " and FSaleOrgId.fname like '%telretra%'  "

        ' An empty account means nothing was chosen in ComboBox1; both web reads are skipped and
        ' only the status bar reset at the end still runs.
        If account = "" Then
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else

            ' Looks up the account row by its ZTMC name; the row supplies the K3CloudZTID,
            ' K3CloudUSERNAME and K3CloudMM values passed to WEBAPI_read. A name that matches no
            ' row gives Nothing and leads to the 帐套 warning below.
            Dim dr As Foxtable.DataRow = OO_00oOO.DataTables("K3CloudZT").Find("ztmc='" & account & "'")


            If dr Is Nothing = False Then

                ' Header mode: with RadioButton1 checked, SplitContainer2's second panel is shown
                ' and a separate header-only read fills Table1; otherwise that read is skipped and
                ' Table1 keeps whatever it held before.
                If (OO_00oOO.Forms("销售订单").Controls("RadioButton1").checked) = True Then
                    OO_00oOO.Forms("销售订单").Controls("SplitContainer2").Panel2.Collapsed = False


                    s5 = "SAL_SaleOrder"

                    ' Header field keys. Position n here pairs with position n in f2 and f3: the
                    ' tenth key, FApproverId, is captioned 审核人ID and typed I, while
                    ' FApproverID.FNAME next to it becomes 审核人. Inserting a field means inserting
                    ' at the same place in all three lists.
                    f1 = "FBillNo,FDocumentStatus,FSaleOrgId.FNAME,FDate,FCustId.FNAME,FSaleDeptId.FNAME,FSaleGroupId.FNAME,F_BHR_xsyText,FCreatorId.FNAME, FApproverId ,FApproverID.FNAME,  FCreateDate,FBillTypeID.FNAME"
                    f1 = f1 & ",FBusinessType,FHeadDeliveryWay,FNote,FLinkMan,FLinkPhone"
                    f1 = f1 & ",FBase.FNAME,FText,FText1,FText2,FAssistant,F_TENU_Text1,F_TENU_Assistant.FDataValue,F_TENU_Assistant1.FDataValue,F_TENU_Text11, F_TENU_Text,F_BHR_Base.FNAME,F_BHR_Text,F_BHR_Text11"
                    f1 = f1 & ",FBillAllAmount,FBillTaxAmount,FBillAmount,FRecBillId.FNAME"


                    ' These captions become the column names of 销售订单_Table1 and are the names that
                    ' SetColVisibleWidth and SetFormat refer to below, so renaming one here means
                    ' renaming it there too.
                    f2 = "单据编号,单据状态,销售组织,日期,客户,销售部门,销售组,销售员,创建人,审核人ID,审核人,创建日期,单据类型"
                    f2 = f2 & ",业务类型,交货方式,备注,收货人姓名,联系电话"
                    f2 = f2 & ",销售合同号,收货人,电话,交货地点,行业,项目订单号,产品线,销售类型,采购订单号,项目名称,事业部,流程单据编号,办事处"
                    f2 = f2 & ",价税合计,税额,金额,收款单号"


                    ' One letter per field, in f1 order; the date keys FDate and FCreateDate carry
                    ' D, FApproverId carries I, and the three bill amounts at the end carry B.
                    f3 = "C,C,C,D,C,C,C,C,C,I,C,D,C"
                    f3 = f3 & ",C,C,C,C,C"
                    f3 = f3 & ",C,C,C,C,C,C,C,C,C,C,C,C,C"
                    f3 = f3 & ",B,B,B,C"

                    ' WEBAPI_read gets the account's ID, user name and K3CloudMM value from the
                    ' K3CloudZT row, then the form ID, field keys and filter. Its String result is
                    ' what WEBAPI_analyze parses, so the two calls must stay in this order.
                    s1 = OO_00oOO.Functions.Execute("WEBAPI_read", dr("K3CloudZTID"), dr("K3CloudUSERNAME"), dr("K3CloudMM"), s5, f1, filter)
                    ' WEBAPI_analyze is told which table to fill and gets the caption and type
                    ' lists along with s1, so f1, f2 and f3 must describe the same fields in the
                    ' same order.
                    OO_00oOO.Functions.Execute("WEBAPI_analyze", "销售订单_Table1", f2, f3, s1)
                    ' Caption|width pairs for header mode; only columns named here are made
                    ' visible, and a name that is not a caption in f2 matches no column.
                    OO_00oOO.Tables("销售订单_Table1").SetColVisibleWidth("单据编号|80|日期|80|客户|80|采购订单号|90|销售合同号|80|价税合计|80|事业部|80|产品线|80|办事处|80|销售员|90|销售类型|80|项目订单号|80|项目名称|80|流程单据编号|80|采购部门|80|销售部门|80|备注|80|创建人|90|审核人|90|审核人ID|90")
                    OO_00oOO.DataTables("销售订单_Table1").DataCols("价税合计").SetFormat("#,##0.00")
                    ' Runs after the visible widths are set, adjusting the columns of the freshly
                    ' loaded table.
                    OO_00oOO.Tables("销售订单_Table1").AutoSizeCols(2)
                End If


                ' The line read always runs, whatever RadioButton1 says, because Table2 is shown
                ' in both modes; it repeats the header keys so each entry row also carries its
                ' bill's header values.
                s5 = "SAL_SaleOrder"
                ' This header block differs from the header-only read: FBillTypeID is read without
                ' .FNAME and the approver fields are left out, so Table2 has no 审核人 columns.
                f1 = "FBillNo,FDocumentStatus,FSaleOrgId.FNAME,FDate,FCustId.FNAME,FSaleDeptId.FNAME,FSaleGroupId.FNAME,F_BHR_xsyText,FCreatorId.FNAME,FCreateDate,FBillTypeID,FBusinessType,FHeadDeliveryWay,FNote"
                f1 = f1 & ",FLinkMan,FLinkPhone,FBase.FNAME,FText,FText1,FText2,FAssistant,F_TENU_Text1,F_TENU_Assistant.FDataValue,F_TENU_Assistant1.FDataValue,F_TENU_Text11,F_TENU_Text,F_BHR_Base.FNAME,F_BHR_Text,F_BHR_Text11,FBillAllAmount,FBillTaxAmount,FBillAmount,FRecBillId.FNAME"
                ' Keys from FMaterialId.fnumber onward are entry fields, paired with the captions
                ' from 物料编码 onward in f2.
                f1 = f1 & ",FMaterialId.fnumber,FMaterialName,FMaterialModel,FUnitID.FNAME,FPrice,FTaxPrice,FPriceUnitId.FNAME,FPriceUnitQty,FEntryTaxRate,FEntryTaxAmount,FAllAmount,FReceiptOrgId.FNAME,FSettleOrgIds.FNAME,FAmount,FEntryNote,FQty,FStockOrgId.FNAME,FBaseUnitId.FNAME,FSupplyOrgId.FNAME,FSOStockId.FNAME,F_BHR_BM"

                f1 = f1 & ",FPriceDiscount,FOldTaxPrice,FOldAmount,FOldAllAmount,FRPAmount,FBaseARJoinQty,FARJOINAMOUNT,FBaseStockOutQty"

                f2 = "单据编号,单据状态,销售组织,日期,客户,销售部门,销售组,销售员,创建人,创建日期,单据类型"
                f2 = f2 & ",业务类型,交货方式,备注,收货人姓名,联系电话"
                f2 = f2 & ",销售合同号,收货人,电话,交货地点,行业,项目订单号,产品线,销售类型,采购订单号,项目名称,事业部,流程单据编号,办事处"
                ' In the line table the bill totals are captioned 合同价税合计, 合同税额 and 合同未税金额, because
                ' 价税合计 and 税额 are used below for the entry fields FAllAmount and FEntryTaxAmount;
                ' each caption has to stay unique within one table.
                f2 = f2 & ",合同价税合计,合同税额,合同未税金额,收款单号"
                f2 = f2 & ",物料编码,物料名称,规格型号,销售单位,未税单价,含税单价,计价单位,计价数量,税率,税额,价税合计,收款组织,结算组织,未税金额,产品备注,产品数量,库存组织,基本单位,供应组织,仓库,部门"
                f2 = f2 & ",单价折扣,返利前价格,返利前金额,返利前价税合计,返利金额,应收数量,应收金额,累计出库数量"


                ' The first line of letters covers the header block, with FDate and FCreateDate at
                ' D and the three totals at B; the next two lines cover the entry fields in f1
                ' order.
                f3 = "C,C,C,D,C,C,C,C,C,D,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,B,B,B,C"
                f3 = f3 & ",C,C,C,C,B,B,C,I,B,B,B,C,C,B,C,I,C,C,C,C,C"
                f3 = f3 & ",B,B,B,B,B,I,B,I"

                ' Same account, form ID and filter as the header read, so Table2 covers the same
                ' bills as Table1.
                s1 = OO_00oOO.Functions.Execute("WEBAPI_read", dr("K3CloudZTID"), dr("K3CloudUSERNAME"), dr("K3CloudMM"), s5, f1, filter)
                OO_00oOO.Functions.Execute("WEBAPI_analyze", "销售订单_Table2", f2, f3, s1)


                ' In header mode Table2 shows only line-oriented columns, because the bill-level
                ' columns are already visible in Table1.
                If (OO_00oOO.Forms("销售订单").Controls("RadioButton1").checked) = True Then
                    OO_00oOO.Tables("销售订单_Table2").SetColVisibleWidth("单据编号|80|销售合同号|80|物料编码|120|物料名称|200|规格型号|150|产品数量|60|含税单价|60|价税合计|60|税率|90|仓库|90|累计出库数量|80|应收数量|80|应收金额|90|产品备注|150")

                    '设置过滤
                    Dim r As Foxtable.Row = OO_00oOO.Tables("销售订单_Table1").Current
                    ' When Table1 has no current row, for example because no bill matched, Table2
                    ' is left without a filter and shows every row it loaded.
                    If r Is Nothing = False Then
                        ' Limits Table2 to the lines of the bill currently selected in Table1,
                        ' matched on 单据编号; the filter is set once here, from whichever row is
                        ' current after the reload.
                        OO_00oOO.Tables("销售订单_Table2").Filter = "[单据编号]='" & r("单据编号") & "'"
                    End If
                Else
                    ' Line-only mode: SplitContainer2's second panel is collapsed, and Table2 also
                    ' shows bill-level columns such as 日期, 客户 and 事业部, so each line row can be
                    ' read on its own.
                    OO_00oOO.Forms("销售订单").Controls("SplitContainer2").Panel2.Collapsed = True
                    OO_00oOO.Tables("销售订单_Table2").SetColVisibleWidth("单据编号|80|日期|80|客户|80|采购订单号|90|销售合同号|80|物料编码|120|物料名称|200|规格型号|150|产品数量|60|含税单价|60|价税合计|60|税率|90|未税单价|90|税额|90|未税金额|90|仓库|90|产品备注|150|累计出库数量|80|应收数量|80|应收金额|90|事业部|80|产品线|80|办事处|80|销售员|80|销售类型|80|项目订单号|80|项目名称|80|流程单据编号|80|销售组织|90|销售部门|80|收货人|90|电话|90|交货地点|90|备注|80")

                End If


                ' Number formats are applied on every load, after the line read; each name must be
                ' a caption from f2 for the DataCols lookup to find it.
                OO_00oOO.DataTables("销售订单_Table2").DataCols("含税单价").SetFormat("#,##0.00")
                OO_00oOO.DataTables("销售订单_Table2").DataCols("价税合计").SetFormat("#,##0.00")
                OO_00oOO.DataTables("销售订单_Table2").DataCols("未税单价").SetFormat("#,##0.00")
                OO_00oOO.DataTables("销售订单_Table2").DataCols("税额").SetFormat("#,##0.00")
                OO_00oOO.DataTables("销售订单_Table2").DataCols("未税金额").SetFormat("#,##0.00")
                OO_00oOO.DataTables("销售订单_Table2").DataCols("合同价税合计").SetFormat("#,##0.00")
                OO_00oOO.DataTables("销售订单_Table2").DataCols("合同税额").SetFormat("#,##0.00")
                OO_00oOO.DataTables("销售订单_Table2").DataCols("合同未税金额").SetFormat("#,##0.00")

                OO_00oOO.Tables("销售订单_Table2").AutoSizeCols(2)


                ' The elapsed time runs from time1 to now; a start at 10.0 s and an end at 12.5 s
                ' shows 耗时:2.5秒. It is written only on this success path.
                Dim time2 As DateTime = DateTime.Now
                Dim timeI As TimeSpan = time2 - time1
                OO_00oOO.Forms("销售订单").Controls("Label10").text = "耗时:" & timeI.TotalSeconds & "秒"

            Else
                ' Reached when ComboBox1 holds a name with no K3CloudZT row, for example a name
                ' removed from the table after the list was filled.
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If


        ' Runs on every path, both warning boxes included, so the status bar is reset whether or
        ' not a read took place.
        Foxtable.RibbonMenu.StatusBar.Reset()
    End Sub
    ''' <summary>
    ''' Turns the ComboBox2 period choice into a date range in DateTimePicker1 and DateTimePicker2
    ''' and then reloads by clicking Button1; the pickers are enabled only for the two manual
    ''' choices.
    ''' </summary>
    Sub AEO1QatS54NJFSBvG(ByVal e As Foxtable.ControlEventArgs)

        Dim s As String = e.Form.Controls("ComboBox2").value

        ' The manual choices clear both pickers and then leave at Case Else below without clicking
        ' Button1, so nothing reloads until a date is set. 某天 keeps DateTimePicker2 disabled
        ' because the filter reads only DateTimePicker1 in that mode.
        If s = "某天" Then
            e.Form.Controls("DateTimePicker1").Enabled = True
            e.Form.Controls("DateTimePicker2").Enabled = False
            e.Form.Controls("DateTimePicker2").value = Nothing
            e.Form.Controls("DateTimePicker1").value = Nothing
        ElseIf s = "某段时间" Then
            e.Form.Controls("DateTimePicker1").Enabled = True
            e.Form.Controls("DateTimePicker2").Enabled = True
            e.Form.Controls("DateTimePicker2").value = Nothing
            e.Form.Controls("DateTimePicker1").value = Nothing
        Else
            ' Every preset, and 全部, disables both pickers, so the range comes only from the Select
            ' Case below.
            e.Form.Controls("DateTimePicker1").Enabled = False
            e.Form.Controls("DateTimePicker2").Enabled = False

        End If

        Select Case s
            Case "今天"
                e.Form.Controls("DateTimePicker1").value = Date.Today
                e.Form.Controls("DateTimePicker2").value = Date.Today
            Case "昨天"
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(-1)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(-1)
            Case "本周"
                ' DayOfWeek counts Sunday as 0, so weeks run from Sunday to Saturday: on a
                ' Wednesday (3) the range is today-3 to today+3.
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek)
            Case "上周"
                ' The same week moved back 7 days; on a Sunday (0) it runs from today-7 to
                ' today-1.
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek - 7)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek - 7)
            Case "本月"
                ' 1 - Day steps back to the 1st; on the 17th that is AddDays(-16). The end adds
                ' one month to that 1st and subtracts a day, giving the month's last day whatever
                ' its length.
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(1 - Date.Today.Day)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(1).AddDays(-1)
            Case "上月"
                ' Start is the 1st of this month minus one month. The end, AddDays(-Day), lands on
                ' the day before this month's 1st: on the 17th it is AddDays(-17).
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(-1)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(-Date.Today.Day)
            Case "本季度"
                Dim z As Date = Date.Today
                ' Quarter start month: for month 8, (8-1)/3 = 2.33, which floors to 2, and 2*3+1 =
                ' 7, so the quarter runs from the 1st of month 7 to the last day of month 9.
                z = New DateTime(z.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker1").value = z
                e.Form.Controls("DateTimePicker2").value = z.AddMonths(3).AddDays(-1)
            Case "上季度"
                Dim z As Date = Date.Today
                z = New DateTime(z.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker1").value = z.AddMonths(-3)
                ' The previous quarter ends the day before the current quarter's first day. In
                ' month 2 the current quarter starts in month 1, so AddMonths(-3) reaches back to
                ' month 10 of the previous year.
                e.Form.Controls("DateTimePicker2").value = z.AddMonths(0).AddDays(-1)
            Case "近季度"
                ' A rolling range from three months before today up to today, not aligned to
                ' quarter boundaries.
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker2").value = Date.Today
            Case "本年度"
                Dim z As Date = New Date(Date.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker1").value = z
                ' The first day of the year plus 12 months minus one day gives the last day of the
                ' same year.
                e.Form.Controls("DateTimePicker2").value = z.AddMonths(12).AddDays(-1)
            Case "上年度"
                e.Form.Controls("DateTimePicker2").value = Nothing
                Dim z As Date = New Date(Date.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker1").value = z
                e.Form.Controls("DateTimePicker2").value = z.AddMonths(12).AddDays(-1)
            Case "全部"
                e.Form.Controls("DateTimePicker2").value = Nothing
                ' 全部 clears both pickers; the loader then uses 1=1 and does not read them.
                e.Form.Controls("DateTimePicker1").value = Nothing
            Case Else
                ' Any choice not listed, 某天 and 某段时间 included, leaves here before the button
                ' click.
                Exit Sub
        End Select

        ' Reached only for the presets and 全部, after both pickers hold their final values, which
        ' the reload then reads.
        e.Form.Controls("Button1").PerformClick
    End Sub
    Sub A6PlPti6G1pXOTcSW(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button1").PerformClick
    End Sub
    Sub ArGtacZRUAULANjg1(ByVal e As Foxtable.ControlEventArgs)
        ' Fills the account list with ZTMC values from K3CloudZT, skipping rows whose ZTMC is
        ' empty and ordering by ZTMC; the loaders look the chosen name up again by ztmc, so the
        ' list and the lookup use the same column.
        e.Sender.ComboList = OO_00oOO.DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")
    End Sub
    Sub AjXppa7e1TYAIUWXY(ByVal e As Foxtable.ControlEventArgs)
        ' Button2 counterpart of the Button1 handlers above; the next handler does the same.
        e.Form.Controls("Button2").PerformClick
    End Sub
    Sub AFZjCeYZC2u1FVvV9(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button2").PerformClick
    End Sub
    ''' <summary>
    ''' Outbound stock loader for the second control group (ComboBox3, ComboBox4, DateTimePicker3/4,
    ''' RadioButton3, SplitContainer4). In header mode, header rows go to 销售订单_Table3;
    ''' header-plus-entry rows always go to 销售订单_Table4. The steps follow the sale-order loader.
    ''' </summary>
    Sub ApXYh1eaeatHvoEDF(ByVal e As Foxtable.ControlEventArgs)
        Dim s1, s5, f1, f2, f3 As String


        Dim time1 As DateTime = DateTime.Now
        Dim account As String = OO_00oOO.Forms("销售订单").Controls("ComboBox3").value
        ' Label10 is shared with the other loaders, so the most recent run of any group decides
        ' what it shows.
        OO_00oOO.Forms("销售订单").Controls("Label10").text = "正在读取【" & account & "】出库单,请稍等..."
        Application.DoEvents()
        Dim period As String
        period = OO_00oOO.Forms("销售订单").Controls("ComboBox4").value


        Dim filter As String
        ' The date filter is built the same way as in the sale-order loader, reading
        ' DateTimePicker3 and DateTimePicker4.
        If period = "某天" Then

            filter = "  FDate= '" & OO_00oOO.Forms("销售订单").Controls("DateTimePicker3").value & "'  "
        ElseIf period = "全部" Then
            filter = "  1=1  "
        Else
            filter = "  FDate>= '" & OO_00oOO.Forms("销售订单").Controls("DateTimePicker3").value & "' and FDate <= '" & OO_00oOO.Forms("销售订单").Controls("DateTimePicker4").value & "'   "
        End If


        ' At this point the sale-organisation clause is the only addition; the CheckBox1 clause
        ' further down is appended only before the line read.
        filter = filter & " and FSaleOrgId.FNAME like '%telretra%'  "

        If account = "" Then
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else

            Dim dr As Foxtable.DataRow = OO_00oOO.DataTables("K3CloudZT").Find("ztmc='" & account & "'")


            If dr Is Nothing = False Then


                ' RadioButton3 selects header mode for this group and shows SplitContainer4's
                ' second panel.
                If (OO_00oOO.Forms("销售订单").Controls("RadioButton3").checked) = True Then
                    OO_00oOO.Forms("销售订单").Controls("SplitContainer4").Panel2.Collapsed = False

                    s5 = "SAL_OUTSTOCK"

                    ' Header keys; this read includes FApproverID.FNAME, which the line read below
                    ' leaves out.
                    f1 = " FBillNo,FDocumentStatus,FSaleOrgId.FNAME,FDate,FCustomerID.FNAME,FDeliveryDeptID.FNAME,FSaleDeptID.FNAME,F_BHR_xsyText,FCarrierID.FNAME,FCarriageNO,FReceiverID.FNAME"
                    f1 = f1 & ",FCreateDate,FCreatorId.FNAME,FApproverID.FNAME"
                    f1 = f1 & ",  FBillTypeID.FNAME,FBussinessType,FNote"
                    f1 = f1 & ",FBase.FNAME,FText,FText1,FText2,F_PSRT_Assistant,FCorrespondOrgId1,F_TENU_Text1,F_TENU_Assistant1.FDataValue,F_TENU_Assistant.FDataValue,F_TENU_Text,F_TENU_Text11,F_TENU_Assistant11.FDataValue,F_BHR_Base.FNAME,FREMARK,F_BHR_Text11,F_BHR_Text,FBillTaxAmount,FBillAmount,FBillAllAmount"


                    ' The captions follow f1 position by position and end with the three bill
                    ' totals 单据税额, 单据金额 and 单据价税合计.
                    f2 = " 单据编号,单据状态,销售组织,日期,客户,发货部门,销售部门,销售员,承运商,运输单号,收货方,创建日期,创建人,审核人"
                    f2 = f2 & ",单据类型,业务类型,备注"
                    f2 = f2 & ",销售合同号,收货人,电话,交货地点,筹资项目,对应组织,项目订单号,销售类型,产品线,项目名称,采购订单号,销售方式,事业部,摘要,办事处,流程单据编号,单据税额,单据金额,单据价税合计"

                    ' A single line of letters for all header fields; the FDate and FCreateDate
                    ' positions carry D and the three totals B.
                    f3 = "C,C,C,D,C,C,C,C,C,C,C,D,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,B,B,B"

                    s1 = OO_00oOO.Functions.Execute("WEBAPI_read", dr("K3CloudZTID"), dr("K3CloudUSERNAME"), dr("K3CloudMM"), s5, f1, filter)
                    OO_00oOO.Functions.Execute("WEBAPI_analyze", "销售订单_Table3", f2, f3, s1)
                    OO_00oOO.Tables("销售订单_Table3").SetColVisibleWidth("单据编号|80|日期|80|客户|80|销售合同号|80|单据价税合计|80|事业部|80|产品线|80|办事处|80|销售员|90|销售类型|80|项目订单号|80|项目名称|80|收货人|90|电话|90|交货地点|90|采购订单号|90|流程单据编号|80|采购部门|80|销售部门|80|创建日期|80|创建人|80|备注|80")
                    ' Only the bill total is formatted in Table3; the other amount columns keep
                    ' their default display.
                    OO_00oOO.DataTables("销售订单_Table3").DataCols("单据价税合计").SetFormat("#,##0.00")
                    OO_00oOO.Tables("销售订单_Table3").AutoSizeCols(2)


                End If


                s5 = "SAL_OUTSTOCK"
                ' Line read keys: the header block without the approver, then FEntity_FENTRYID and
                ' the entry fields.
                f1 = " FBillNo,FDocumentStatus,FSaleOrgId.FNAME,FDate,FCustomerID.FNAME,FDeliveryDeptID.FNAME,FSaleDeptID.FNAME,F_BHR_xsyText,FCarrierID.FNAME,FCarriageNO,FReceiverID.FNAME"
                f1 = f1 & ",FCreateDate,FCreatorId.FNAME,FBillTypeID.FNAME,FBussinessType,FNote"
                f1 = f1 & ",FBase.FNAME,FText,FText1,FText2,F_PSRT_Assistant,FCorrespondOrgId1,F_TENU_Text1,F_TENU_Assistant1.FDataValue,F_TENU_Assistant.FDataValue,F_TENU_Text,F_TENU_Text11,F_TENU_Assistant11.FDataValue,F_BHR_Base.FNAME,FREMARK,F_BHR_Text11,F_BHR_Text,FBillTaxAmount,FBillAmount,FBillAllAmount"

                f1 = f1 & ",FEntity_FENTRYID,FMaterialID.FNUMBER,FMaterialName,FMateriaModel,FRealQty,FStockID.FNAME,FEntrynote,FAuxPropId,FReturnQty,FARJoinQty,FARJOINAMOUNT,FARNOTJOINQTY,FTaxPrice,FAllAmount,FEntryTaxRate,FPrice,FEntryTaxAmount,FAmount,FBefDisAllAmt,FDiscount,FDiscountRate"


                f2 = " 单据编号,单据状态,销售组织,日期,客户,发货部门,销售部门,销售员,承运商,运输单号,收货方,创建日期,创建人,单据类型,业务类型,备注"
                f2 = f2 & ",销售合同号,收货人,电话,交货地点,筹资项目,对应组织,项目订单号,销售类型,产品线,项目名称,采购订单号,销售方式,事业部,摘要,办事处,流程单据编号,单据税额,单据金额,单据价税合计"

                ' The entry captions include FENTRYID as a column name and reuse 价税合计, 税额 and 金额,
                ' which is possible because the bill totals above carry the 单据 prefix.
                f2 = f2 & ",FENTRYID,物料编码,物料名称,规格型号,实发数量,仓库,产品备注,辅助属性,关联退货数量,关联应收数量,关联应收金额,未关联应收数量,含税单价,价税合计,税率,单价,税额,金额,折前价税合计,折扣额,折扣率"


                f3 = "C,C,C,D,C,C,C,C,C,C,C,D,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,B,B,B"

                ' Entry letters: FEntity_FENTRYID and the quantity fields FRealQty, FReturnQty,
                ' FARJoinQty and FARNOTJOINQTY carry I, and the prices, amounts and rates carry B.
                f3 = f3 & ",I,C,C,C,I,C,C,C,I,I,B,I,B,B,B,B,B,B,B,B,B"

                ' This condition is appended after the header read has already used filter, so it
                ' narrows only the line table. With CheckBox1 ticked, Table3 can list bills that
                ' have no rows in Table4.
                If (e.Form.Controls("CheckBox1").checked) = True Then
                    filter = filter & "  and  FStockID.FNAME  like '%暂估%' "
                End If


                s1 = OO_00oOO.Functions.Execute("WEBAPI_read", dr("K3CloudZTID"), dr("K3CloudUSERNAME"), dr("K3CloudMM"), s5, f1, filter)
                OO_00oOO.Functions.Execute("WEBAPI_analyze", "销售订单_Table4", f2, f3, s1)

                If (OO_00oOO.Forms("销售订单").Controls("RadioButton3").checked) = True Then
                    ' Header-mode column list for Table4; like Table2's, it shows line-oriented
                    ' columns.
                    OO_00oOO.Tables("销售订单_Table4").SetColVisibleWidth("单据编号|80|销售合同号|80|物料编码|90|物料名称|90|规格型号|90|实发数量|90|含税单价|90|价税合计|90|仓库|90|关联退货数量|90|关联应收数量|90|未关联应收数量|90|税率|90|单价|90|税额|90|金额|90|产品备注|90")

                    '设置过滤
                    Dim r As Foxtable.Row = OO_00oOO.Tables("销售订单_Table3").Current
                    If r Is Nothing = False Then
                        ' Shows only the lines of the current Table3 bill; with CheckBox1 ticked
                        ' that bill may have no matching lines, which leaves Table4 empty.
                        OO_00oOO.Tables("销售订单_Table4").Filter = "[单据编号]='" & r("单据编号") & "'"
                    End If
                Else
                    OO_00oOO.Forms("销售订单").Controls("SplitContainer4").Panel2.Collapsed = True
                    ' The line-only list adds bill-level columns such as 日期, 客户 and 收货人, so each
                    ' row can be read without Table3.
                    OO_00oOO.Tables("销售订单_Table4").SetColVisibleWidth("单据编号|80|日期|80|客户|80|销售合同号|80|事业部|80|产品线|80|办事处|80|销售员|90|销售类型|80|项目订单号|80|项目名称|80|物料编码|90|物料名称|90|规格型号|90|实发数量|90|含税单价|90|价税合计|90|仓库|90|关联应收数量|90|未关联应收数量|90|税率|90|单价|90|税额|90|金额|90|产品备注|90|收货人|90|电话|90|交货地点|90|采购订单号|90|流程单据编号|80|采购部门|80|销售部门|80|备注|80")

                End If


                ' Only 价税合计 is formatted here; 含税单价, 税额 and the other amounts keep their default
                ' display.
                OO_00oOO.DataTables("销售订单_Table4").DataCols("价税合计").SetFormat("#,##0.00")
                OO_00oOO.Tables("销售订单_Table4").AutoSizeCols(2)

                Dim time2 As DateTime = DateTime.Now
                Dim timeI As TimeSpan = time2 - time1
                OO_00oOO.Forms("销售订单").Controls("Label10").text = "耗时:" & timeI.TotalSeconds & "秒"

            Else
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If


        Foxtable.RibbonMenu.StatusBar.Reset()
    End Sub
    ''' <summary>
    ''' Period handler for ComboBox4, with the same rules and ranges as the ComboBox2 handler; it
    ''' writes DateTimePicker3/4 and clicks Button2.
    ''' </summary>
    Sub ABFZd1rZLVPT7z168(ByVal e As Foxtable.ControlEventArgs)

        Dim s As String = e.Form.Controls("ComboBox4").value

        If s = "某天" Then
            e.Form.Controls("DateTimePicker3").Enabled = True
            e.Form.Controls("DateTimePicker4").Enabled = False
            e.Form.Controls("DateTimePicker4").value = Nothing
            e.Form.Controls("DateTimePicker3").value = Nothing
        ElseIf s = "某段时间" Then
            e.Form.Controls("DateTimePicker3").Enabled = True
            e.Form.Controls("DateTimePicker4").Enabled = True
            e.Form.Controls("DateTimePicker4").value = Nothing
            e.Form.Controls("DateTimePicker3").value = Nothing
        Else
            e.Form.Controls("DateTimePicker3").Enabled = False
            e.Form.Controls("DateTimePicker4").Enabled = False

        End If

        Select Case s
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
                e.Form.Controls("DateTimePicker4").value = Date.Today.AddDays(-Date.Today.Day)
            Case "本季度"
                Dim z As Date = Date.Today
                z = New DateTime(z.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker3").value = z
                e.Form.Controls("DateTimePicker4").value = z.AddMonths(3).AddDays(-1)
            Case "上季度"
                Dim z As Date = Date.Today
                z = New DateTime(z.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker3").value = z.AddMonths(-3)
                e.Form.Controls("DateTimePicker4").value = z.AddMonths(0).AddDays(-1)
            Case "近季度"
                e.Form.Controls("DateTimePicker3").value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker4").value = Date.Today
            Case "本年度"
                Dim z As Date = New Date(Date.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker3").value = z
                e.Form.Controls("DateTimePicker4").value = z.AddMonths(12).AddDays(-1)
            Case "上年度"
                e.Form.Controls("DateTimePicker4").value = Nothing
                Dim z As Date = New Date(Date.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker3").value = z
                e.Form.Controls("DateTimePicker4").value = z.AddMonths(12).AddDays(-1)
            Case "全部"
                e.Form.Controls("DateTimePicker4").value = Nothing
                e.Form.Controls("DateTimePicker3").value = Nothing
            Case Else
                ' As in the first handler, 某天 and 某段时间 stop here without a reload.
                Exit Sub
        End Select

        e.Form.Controls("Button2").PerformClick
    End Sub
    Sub AlpisLyB7GbnJc8my(ByVal e As Foxtable.ControlEventArgs)
        ' Builds the same ZTMC account list as the first group's handler.
        e.Sender.ComboList = OO_00oOO.DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")
    End Sub
    Sub ATH58tQBN3BKQgWrc(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button2").PerformClick
    End Sub
    ''' <summary>
    ''' Button3 counterpart of the click-forwarding handlers; the next handler does the same.
    ''' </summary>
    Sub AIzhHV6nXeQsnQNOu(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button3").PerformClick
    End Sub
    Sub A2revR28YpCYxzGIF(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button3").PerformClick
    End Sub
    ''' <summary>
    ''' Receivable loader for the third group. The form name, control names and table names are held
    ''' in locals (b5, radio1, radioC2, table1, table2), and the rest of the body refers only to
    ''' those locals.
    ''' </summary>
    Sub Ajxwl33XA64GaxP6E(ByVal e As Foxtable.ControlEventArgs)

        Dim s5, f1, s1, f2, f3 As String
        Dim d2 As DateTime
        Dim time1 As DateTime = DateTime.Now

        Dim b5 As String = "销售订单"
        Dim b6 As String = "应收单"

        Dim account As String = OO_00oOO.Forms(b5).Controls("ComboBox5").value
        Dim period As String = OO_00oOO.Forms(b5).Controls("ComboBox6").value
        ' The picker values are converted to DateTime here, before the period is checked, so the
        ' filter text below comes from DateTime's string form rather than from the raw control
        ' value.
        Dim d3 As DateTime = OO_00oOO.Forms(b5).Controls("DateTimePicker5").value
        Dim d4 As DateTime = OO_00oOO.Forms(b5).Controls("DateTimePicker6").value

        Dim radio1 As String = "RadioButton5"
        Dim radioC2 As String = "SplitContainer6"
        ' table1 is 销售订单_Table5 and receives the headers; table2 is 销售订单_Table6 and receives the
        ' header-plus-entry rows.
        Dim table1 As String = b5 & "_Table5"
        Dim table2 As String = b5 & "_Table6"

        OO_00oOO.Forms(b5).Controls("Label10").text = "正在读取【" & account & "】" & b6 & ",请稍等..."
        Application.DoEvents()
        Dim strF As String
        If period = "某天" Then
            strF = "  FDate= '" & d3 & "'  "
        ElseIf period = "全部" Then
            strF = "  1=1  "
        Else
            strF = "  FDate>= '" & d3 & "' and FDate <= '" & d4 & "'   "
        End If


        ' The same sale-organisation pattern as in the first two loaders, written against
        ' FSALEORGID.
        strF = strF & " and FSALEORGID.FNAME  like '%telretra%'  "


        If account = "" Then
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else

            Dim r1 As Foxtable.DataRow = OO_00oOO.DataTables("K3CloudZT").Find("ztmc='" & account & "'")


            If r1 Is Nothing = False Then


                If (OO_00oOO.Forms(b5).Controls(radio1).checked) = True Then
                    OO_00oOO.Forms(b5).Controls(radioC2).Panel2.Collapsed = False

                    s5 = "AR_receivable"


                    ' Header keys; FALLAMOUNTFOR, the bill total, is captioned 价税合计 in this table.
                    f1 = "FBillNo,FDocumentStatus,FDATE,FSETTLEORGID.FNAME,FBillTypeID.FNAME,FCreateDate,FCreatorId.FNAME, FApproverID.FNAME,  FALLAMOUNTFOR"
                    f1 = f1 & ",FCUSTOMERID.FNAME,FSALEORGID.FNAME,FSALEDEPTID.FNAME,FSALEERID.FNAME,FSALESBUSTYPE,FPAYORGID.FNAME,FBUSINESSTYPE,FMatchMethodID,FAR_Remark,FRedBlue"
                    f1 = f1 & ",FBase.fname,FAssistant.FDataValue,FText,F_BHR_Assistant,F_BHR_Text,F_BHR_Text1,F_BHR_Text11"


                    f2 = "单据编号,单据状态,业务日期,结算组织,单据类型,创建日期,创建人,审核人,价税合计,客户,销售组织,销售部门,销售员,销售业务类型,收款组织"
                    f2 = f2 & ",业务类型,核销方式,备注,红蓝字"
                    f2 = f2 & ",销售合同号,客户行业,项目进度,项目,发票号码,发票代码,办事处"


                    ' The FDATE and FCreateDate positions carry D, FALLAMOUNTFOR carries B, and
                    ' the rest are C.
                    f3 = "C,C,D,C,C,D,C,C,B,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C"

                    s1 = OO_00oOO.Functions.Execute("WEBAPI_read", r1("K3CloudZTID"), r1("K3CloudUSERNAME"), r1("K3CloudMM"), s5, f1, strF)
                    OO_00oOO.Functions.Execute("WEBAPI_analyze", table1, f2, f3, s1)
                    ' Visible columns and widths for table1 in header mode.
                    OO_00oOO.Tables(table1).SetColVisibleWidth("单据编号|80|业务日期|80|客户|80|销售合同号|80|价税合计|80|事业部|80|销售部门|80|办事处|80|销售员|90|创建人|90|创建日期|90|审核人|90|销售组织|90|发票号码|90|发票代码|90|流程单据编号|80|备注|80")
                    OO_00oOO.DataTables(table1).DataCols("价税合计").SetFormat("#,##0.00")
                    OO_00oOO.Tables(table1).AutoSizeCols(2)
                End If


                s5 = "AR_receivable"


                f1 = "FBillNo,FDocumentStatus,FDATE,FSETTLEORGID.FNAME,FBillTypeID.FNAME,FCreateDate,FCreatorId.FNAME,FALLAMOUNTFOR"
                f1 = f1 & ",FCUSTOMERID.FNAME,FSALEORGID.FNAME,FSALEDEPTID.FNAME,FSALEERID.FNAME,FSALESBUSTYPE,FPAYORGID.FNAME,FBUSINESSTYPE,FMatchMethodID,FAR_Remark,FRedBlue"
                f1 = f1 & ",FBase.fname,FAssistant.FDataValue,FText,F_BHR_Assistant,F_BHR_Text,F_BHR_Text1,F_BHR_Text11"

                f1 = f1 & ",FEntityDetail_FEntryID,FMATERIALID.FNUMBER,FMaterialName,FModel,FMaterialType,FPrice,FTaxPrice,FPriceQty,FEntryTaxRate,FNoTaxAmountFor_D  ,FTAXAMOUNTFOR_D,FALLAMOUNTFOR_D,FComment,FIVALLAMOUNTFOR,FORDERNUMBER,FSOURCETYPE,FSourceBillNo,FBUYIVQTY,FOPENQTY_D,FSOURCEBILLTYPEID,FRECEIVEAMOUNT,FNORECEIVEAMOUNT,FNOINVOICEAMOUNT,FNOINVOICEQTY,FOUTSTOCKID"

                ' In the line table the bill total is captioned 总价税合计, so that 价税合计 can name the
                ' entry amount FALLAMOUNTFOR_D.
                f2 = "单据编号,单据状态,业务日期,结算组织,单据类型,创建日期,创建人,总价税合计,客户,销售组织,销售部门,销售员,销售业务类型,收款组织,业务类型,核销方式,备注,红蓝字"
                f2 = f2 & ",销售合同号,客户行业,项目进度,项目,发票号码,发票代码,办事处"

                f2 = f2 & ",FEntryID,物料编码,物料名称,规格型号,物料类别,单价,含税单价,计价数量,税率,不含税金额  ,税额,价税合计,产品备注,销售发票价税合计,销售订单号,源单类型,源单编号,销售发票数量,已开票核销数量,源单单据类型 ,已结算金额,未结算金额,未开票核销金额,未开票核销数量,出库单号"

                f3 = "C,C,D,C,C,D,C,B,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C,C"

                ' Entry letters: FEntityDetail_FEntryID, FPriceQty, FBUYIVQTY, FOPENQTY_D and
                ' FNOINVOICEQTY carry I, and the prices, tax figures and amounts carry B.
                f3 = f3 & ",I,C,C,C,C,B,B,I,B,B ,B,B,C,B,C,C,C,I,I,C,B,B,B,I,C"

                ' Same filter as the header read; this loader adds no condition for the line read
                ' only.
                s1 = OO_00oOO.Functions.Execute("WEBAPI_read", r1("K3CloudZTID"), r1("K3CloudUSERNAME"), r1("K3CloudMM"), s5, f1, strF)
                OO_00oOO.Functions.Execute("WEBAPI_analyze", table2, f2, f3, s1)


                If (OO_00oOO.Forms(b5).Controls(radio1).checked) = True Then
                    OO_00oOO.Tables(table2).SetColVisibleWidth("单据编号|80|销售合同号|80|物料编码|120|物料名称|200|规格型号|150|物料类别|90|计价数量|60|含税单价|60|价税合计|60|税率|80|产品备注|150|销售订单号|90|发票号码|90|发票代码|90|未开票核销数量|80")

                    '设置过滤
                    Dim r As Foxtable.Row = OO_00oOO.Tables(table1).Current

                    If r Is Nothing = False Then
                        OO_00oOO.Tables(table2).Filter = "[单据编号]='" & r("单据编号") & "'"
                    End If
                Else
                    OO_00oOO.Forms(b5).Controls(radioC2).Panel2.Collapsed = True
                    OO_00oOO.Tables(table2).SetColVisibleWidth("单据编号|80|业务日期|80|客户|80|销售合同号|80|物料编码|120|物料名称|200|规格型号|150|物料类别|90|计价数量|60|含税单价|60|价税合计|60|税率|80|销售订单号|90|发票号码|90|发票代码|90|未开票核销数量|80|产品备注|150")

                End If


                ' Columns are formatted by name rather than from a fixed list: a numeric column
                ' gets #,##0.00 only when its name contains 额, 单价 or 合计. 价税合计 and 含税单价 are
                ' formatted, while 计价数量 and 税率 contain none of the three and are skipped.
                For Each dc1 As Foxtable.DataCol In OO_00oOO.DataTables(table2).DataCols
                    If dc1.IsNumeric = True Then

                        ' The whole OrElse test is negated, so Continue For skips a column only
                        ' when none of the three fragments appear; String.Contains is an ordinal
                        ' .NET match and is not affected by Option Compare Text.
                        If (dc1.Name.Contains("额") = True OrElse dc1.Name.Contains("单价") OrElse dc1.Name.Contains("合计")) = False Then
                            Continue For
                        End If


                        OO_00oOO.DataTables(table2).DataCols(dc1.Name).SetFormat("#,##0.00")
                    End If
                Next

                OO_00oOO.Tables(table2).AutoSizeCols(2)


                ' d2 is set only here, on the success path, and the elapsed time is shown in the
                ' same way as in the other loaders.
                d2 = DateTime.Now
                Dim timeI As TimeSpan
                timeI = d2 - time1
                OO_00oOO.Forms(b5).Controls("Label10").text = "耗时:" & timeI.TotalSeconds & "秒"

            Else
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If
        Foxtable.RibbonMenu.StatusBar.Reset()
    End Sub
    ''' <summary>
    ''' Period handler for ComboBox6, identical to the ComboBox2 one except that it writes
    ''' DateTimePicker5/6 and clicks Button3.
    ''' </summary>
    Sub Ar1vNntZpXi2Zrq1I(ByVal e As Foxtable.ControlEventArgs)

        Dim s As String = e.Form.Controls("ComboBox6").value

        If s = "某天" Then
            e.Form.Controls("DateTimePicker5").Enabled = True
            e.Form.Controls("DateTimePicker6").Enabled = False
            e.Form.Controls("DateTimePicker6").value = Nothing
            e.Form.Controls("DateTimePicker5").value = Nothing
        ElseIf s = "某段时间" Then
            e.Form.Controls("DateTimePicker5").Enabled = True
            e.Form.Controls("DateTimePicker6").Enabled = True
            e.Form.Controls("DateTimePicker6").value = Nothing
            e.Form.Controls("DateTimePicker5").value = Nothing
        Else
            e.Form.Controls("DateTimePicker5").Enabled = False
            e.Form.Controls("DateTimePicker6").Enabled = False

        End If

        Select Case s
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
                e.Form.Controls("DateTimePicker6").value = Date.Today.AddDays(-Date.Today.Day)
            Case "本季度"
                Dim z As Date = Date.Today
                z = New DateTime(z.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker5").value = z
                e.Form.Controls("DateTimePicker6").value = z.AddMonths(3).AddDays(-1)
            Case "上季度"
                Dim z As Date = Date.Today
                z = New DateTime(z.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker5").value = z.AddMonths(-3)
                e.Form.Controls("DateTimePicker6").value = z.AddMonths(0).AddDays(-1)
            Case "近季度"
                e.Form.Controls("DateTimePicker5").value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker6").value = Date.Today
            Case "本年度"
                Dim z As Date = New Date(Date.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker5").value = z
                e.Form.Controls("DateTimePicker6").value = z.AddMonths(12).AddDays(-1)
            Case "上年度"
                e.Form.Controls("DateTimePicker6").value = Nothing
                Dim z As Date = New Date(Date.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker5").value = z
                e.Form.Controls("DateTimePicker6").value = z.AddMonths(12).AddDays(-1)
            Case "全部"
                e.Form.Controls("DateTimePicker6").value = Nothing
                e.Form.Controls("DateTimePicker5").value = Nothing
            Case Else
                ' 某天 and 某段时间 stop here; Button3 is clicked only for the presets and 全部.
                Exit Sub
        End Select


        e.Form.Controls("Button3").PerformClick
    End Sub
    Sub ApIy1tidzujojETU3(ByVal e As Foxtable.ControlEventArgs)
        ' The same ZTMC account list again.
        e.Sender.ComboList = OO_00oOO.DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")
    End Sub
    Sub A9VU7K6lRbaqywwbl(ByVal e As Foxtable.ControlEventArgs)
        ' Button4 counterpart of the click-forwarding handlers; the next handler does the same.
        e.Form.Controls("Button4").PerformClick
    End Sub
    Sub AKJiBR9lCs6dW2NbT(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Button4").PerformClick
    End Sub
    ''' <summary>
    ''' Receipt-bill loader for the fourth group (ComboBox7/8, DateTimePicker7/8, RadioButton7,
    ''' SplitContainer8). It fills 销售订单_Table7 and 销售订单_Table8 in the same header-then-line order as
    ''' the receivable loader.
    ''' </summary>
    Sub Aeh5xqdoRE84Pibr3(ByVal e As Foxtable.ControlEventArgs)
        Dim s5, f1, s1, f2, f3 As String
        Dim d2 As DateTime
        Dim time1 As DateTime = DateTime.Now

        Dim b5 As String = "销售订单"
        Dim b6 As String = "收款单"

        Dim account As String = OO_00oOO.Forms(b5).Controls("ComboBox7").value
        Dim period As String = OO_00oOO.Forms(b5).Controls("ComboBox8").value
        ' As in the receivable loader, the picker values are converted to DateTime before the
        ' filter is built.
        Dim d3 As DateTime = OO_00oOO.Forms(b5).Controls("DateTimePicker7").value
        Dim d4 As DateTime = OO_00oOO.Forms(b5).Controls("DateTimePicker8").value

        Dim radio1 As String = "RadioButton7"
        Dim radioC2 As String = "SplitContainer8"
        Dim table1 As String = b5 & "_Table7"
        Dim table2 As String = b5 & "_Table8"

        OO_00oOO.Forms(b5).Controls("Label10").text = "正在读取【" & account & "】" & b6 & ",请稍等..."
        Application.DoEvents()
        Dim strF As String
        If period = "某天" Then
            strF = "  FDate= '" & d3 & "'  "
        ElseIf period = "全部" Then
            strF = "  1=1  "
        Else
            strF = "  FDate>= '" & d3 & "' and FDate <= '" & d4 & "'   "
        End If


        ' Unlike the other three loaders, no sale-organisation clause is appended, so strF carries
        ' only the date condition, or 1=1 for 全部.
        If account = "" Then
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else

            Dim r1 As Foxtable.DataRow = OO_00oOO.DataTables("K3CloudZT").Find("ztmc='" & account & "'")

            If r1 Is Nothing = False Then


                If (OO_00oOO.Forms(b5).Controls(radio1).checked) = True Then
                    OO_00oOO.Forms(b5).Controls(radioC2).Panel2.Collapsed = False

                    s5 = "AR_RECEIVEBILL"


                    ' Header keys; FREALRECAMOUNTFOR is captioned 实收金额, and FRECAMOUNTFOR is
                    ' captioned 总收款金额, the column formatted after the header read.
                    f1 = "FBillNo,FDOCUMENTSTATUS,FCreatorId.FNAME,FCreateDate,FSALEORGID.FNAME,FDATE,FSALEERID.FNAME,FSALEDEPTID.FNAME,FBillTypeID.FNAME,FREALRECAMOUNTFOR,FCONTACTUNITTYPE,FCONTACTUNIT.FNAME,FPAYUNITTYPE,FPAYUNIT.FNAME"
                    f1 = f1 & "  ,FBUSINESSTYPE,FDepartment,FPAYORGID.FNAME,FRECAMOUNTFOR,FMatchMethodID,FKDPAYNO,FREMARK,FTHIRDBILLNO,FBase.FNAME,FAssistant.FDataValue "
                    f1 = f1 & ",F_BHR_Assistant,F_BHR_Assistant1,F_BHR_Text1,F_BHR_Text,F_BHR_Text11"

                    f2 = "单据编号,单据状态,创建人,创建日期,销售组织,业务日期,销售员,销售部门,单据类型,实收金额,往来单位类型, 往来单位,付款单位类型,付款单位"
                    f2 = f2 & ",业务类型,部门,收款组织,总收款金额,核销方式,金蝶支付流水号,备注,第三方单据编号,销售合同号,客户行业,项目,合同类别,发票代码,发票号码,办事处"

                    ' The FCreateDate and FDATE positions carry D, and the two amounts,
                    ' FREALRECAMOUNTFOR and FRECAMOUNTFOR, carry B.
                    f3 = "C,C,C,D,C,D,C,C,C,B,C,C,C,C,C,C,C,B,C,C,C,C,C,C,C,C,C,C,C"

                    s1 = OO_00oOO.Functions.Execute("WEBAPI_read", r1("K3CloudZTID"), r1("K3CloudUSERNAME"), r1("K3CloudMM"), s5, f1, strF)
                    OO_00oOO.Functions.Execute("WEBAPI_analyze", table1, f2, f3, s1)
                    OO_00oOO.Tables(table1).SetColVisibleWidth("单据编号|80|业务日期|80|付款单位|80|客户行业|80|销售合同号|90|总收款金额|80|销售部门|80|销售员|90|收款组织|90|单据类型|80|办事处|80|备注|80|发票代码|90|发票号码|90|创建人|90|创建日期|90")
                    OO_00oOO.DataTables(table1).DataCols("总收款金额").SetFormat("#,##0.00")
                    OO_00oOO.Tables(table1).AutoSizeCols(2)
                End If


                s5 = "AR_RECEIVEBILL"


                f1 = "FBillNo,FDOCUMENTSTATUS,FCreatorId.FNAME,FCreateDate,FSALEORGID.FNAME,FDATE,FSALEERID.FNAME,FSALEDEPTID.FNAME,FBillTypeID.FNAME,FREALRECAMOUNTFOR,FCONTACTUNITTYPE,FCONTACTUNIT.FNAME,FPAYUNITTYPE,FPAYUNIT.FNAME"
                f1 = f1 & "  ,FBUSINESSTYPE,FDepartment,FPAYORGID.FNAME,FRECAMOUNTFOR,FMatchMethodID,FKDPAYNO,FREMARK,FTHIRDBILLNO,FBase.FNAME,FAssistant.FDataValue "
                f1 = f1 & ",F_BHR_Assistant,F_BHR_Assistant1,F_BHR_Text1,F_BHR_Text,F_BHR_Text11"


                ' Entry keys. FRECTOTALAMOUNTFOR and FREALRECAMOUNTFOR_D are captioned 应收金额2 and
                ' 实收金额2, and FCOMMENT is captioned 备注2, which keeps them apart from the header's
                ' 实收金额 and 备注.
                f1 = f1 & ",FSETTLETYPEID.FNAME,FPURPOSEID.FNAME,FRECEIVEITEMTYPE,FRECEIVEITEM,FRECTOTALAMOUNTFOR,FREALRECAMOUNTFOR_D,FACCOUNTID.FNAME,FRECACCOUNTNAME,FRECBANKID,FOPPOSITEBANKACCOUNT,FOPPOSITECCOUNTNAME,FCOMMENT,FPOSTDATE,FMATERIALID,FMATERIALNAME,FPrice,FQty,FSALEORDERNO,FWRITTENOFFAMOUNTFOR_D,FNOTVERIFICATEAMOUNT"


                f2 = "单据编号,单据状态,创建人,创建日期,销售组织,业务日期,销售员,销售部门,单据类型,实收金额,往来单位类型, 往来单位,付款单位类型,付款单位"
                f2 = f2 & ",业务类型,部门,收款组织,总收款金额,核销方式,金蝶支付流水号,备注,第三方单据编号,销售合同号,客户行业,项目,合同类别,发票代码,发票号码,办事处"

                f2 = f2 & ",结算方式,收款用途,预收项目类型,预收销售订单,应收金额2,实收金额2,我方银行账号,我方账户名称,我方开户行,对方银行账号,对方账户名称,备注2,登账日期,物料编码,物料名称,含税单价,数量,销售订单号,已核销金额,未核销金额"

                f3 = "C,C,C,D,C,D,C,C,C,B,C,C,C,C,C,C,C,B,C,C,C,C,C,C,C,C,C,C,C"

                ' Among the entry letters, FPOSTDATE carries D, FQty carries I, and the amount and
                ' price fields carry B.
                f3 = f3 & ",C,C,C,C,B,B,C,C,C,C,C,C,D,C,C,B,I,C,B,B"

                s1 = OO_00oOO.Functions.Execute("WEBAPI_read", r1("K3CloudZTID"), r1("K3CloudUSERNAME"), r1("K3CloudMM"), s5, f1, strF)
                OO_00oOO.Functions.Execute("WEBAPI_analyze", table2, f2, f3, s1)


                If (OO_00oOO.Forms(b5).Controls(radio1).checked) = True Then
                    OO_00oOO.Tables(table2).SetColVisibleWidth("单据编号|80|业务日期|80|付款单位|80|结算方式|80|收款用途|80|预收销售订单|80|应收金额2|80|实收金额2|80|我方开户行|80|对方账户名称|80|备注|80|登账日期|80|物料编码|80|物料名称|80|含税单价|80|数量|80|销售订单号|80|已核销金额|80|未核销金额|80")

                    '设置过滤
                    Dim r As Foxtable.Row = OO_00oOO.Tables(table1).Current

                    If r Is Nothing = False Then
                        ' The same single-bill filter as in the other groups, keyed on 单据编号 from
                        ' the current row of table1.
                        OO_00oOO.Tables(table2).Filter = "[单据编号]='" & r("单据编号") & "'"
                    End If
                Else
                    OO_00oOO.Forms(b5).Controls(radioC2).Panel2.Collapsed = True
                    ' The line-only list combines the header columns of table1's layout with the
                    ' entry columns, so table2 can be read on its own.
                    OO_00oOO.Tables(table2).SetColVisibleWidth("单据编号|80|业务日期|80|付款单位|80|客户行业|80|销售合同号|90|总收款金额|80|销售部门|80|销售员|90|收款组织|90|单据类型|80|办事处|80|备注|80|发票代码|90|发票号码|90|创建人|90|创建日期|90|结算方式|80|收款用途|80|预收销售订单|80|应收金额2|80|实收金额2|80|我方开户行|80|对方账户名称|80|备注2|80|登账日期|80|物料编码|80|物料名称|80|含税单价|80|数量|80|销售订单号|80|已核销金额|80|未核销金额|80")

                End If


                ' This loader sets no number format on table2; its amount columns keep their
                ' default display.
                OO_00oOO.Tables(table2).AutoSizeCols(2)


                d2 = DateTime.Now
                Dim timeI As TimeSpan
                timeI = d2 - time1
                OO_00oOO.Forms(b5).Controls("Label10").text = "耗时:" & timeI.TotalSeconds & "秒"

            Else
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If
        Foxtable.RibbonMenu.StatusBar.Reset()
    End Sub
    ''' <summary>
    ''' Period handler for ComboBox8, driving DateTimePicker7/8 and Button4 with the same ranges as
    ''' the others.
    ''' </summary>
    Sub AZM2FKbL9JA6gzSZ5(ByVal e As Foxtable.ControlEventArgs)

        Dim s As String = e.Form.Controls("ComboBox8").value

        If s = "某天" Then
            e.Form.Controls("DateTimePicker7").Enabled = True
            e.Form.Controls("DateTimePicker8").Enabled = False
            e.Form.Controls("DateTimePicker8").value = Nothing
            e.Form.Controls("DateTimePicker7").value = Nothing
        ElseIf s = "某段时间" Then
            e.Form.Controls("DateTimePicker7").Enabled = True
            e.Form.Controls("DateTimePicker8").Enabled = True
            e.Form.Controls("DateTimePicker8").value = Nothing
            e.Form.Controls("DateTimePicker7").value = Nothing
        Else
            e.Form.Controls("DateTimePicker7").Enabled = False
            e.Form.Controls("DateTimePicker8").Enabled = False

        End If

        Select Case s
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
                e.Form.Controls("DateTimePicker8").value = Date.Today.AddDays(-Date.Today.Day)
            Case "本季度"
                Dim z As Date = Date.Today
                z = New DateTime(z.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker7").value = z
                e.Form.Controls("DateTimePicker8").value = z.AddMonths(3).AddDays(-1)
            Case "上季度"
                Dim z As Date = Date.Today
                z = New DateTime(z.Year, Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker7").value = z.AddMonths(-3)
                e.Form.Controls("DateTimePicker8").value = z.AddMonths(0).AddDays(-1)
            Case "近季度"
                e.Form.Controls("DateTimePicker7").value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker8").value = Date.Today
            Case "本年度"
                Dim z As Date = New Date(Date.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker7").value = z
                e.Form.Controls("DateTimePicker8").value = z.AddMonths(12).AddDays(-1)
            Case "上年度"
                e.Form.Controls("DateTimePicker8").value = Nothing
                Dim z As Date = New Date(Date.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker7").value = z
                e.Form.Controls("DateTimePicker8").value = z.AddMonths(12).AddDays(-1)
            Case "全部"
                e.Form.Controls("DateTimePicker8").value = Nothing
                e.Form.Controls("DateTimePicker7").value = Nothing
            Case Else
                Exit Sub
        End Select


        e.Form.Controls("Button4").PerformClick
    End Sub
    Sub AqUuP3XuQFqXtpykl(ByVal e As Foxtable.ControlEventArgs)
        ' Account list for this group, built from the same ZTMC query.
        e.Sender.ComboList = OO_00oOO.DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")
    End Sub
End Module
