' Event handlers for the 调拨单 form. One resets both grids to a single placeholder column, and one
' fills the account drop-down from the K3CloudZT table. One turns a period choice into a date
' range and, for preset periods, clicks Button1. The query handler reads the account, period and
' dates from the form and finds the account's login values in K3CloudZT. It then calls WEBAPI_read
' and passes the reply to WEBAPI_analyze to fill 调拨单_Table2, and also 调拨单_Table1 when RadioButton1
' is checked.
Option Compare Text
Imports Foxtable
Imports Foxtable.Entities

Public Module UserCode


    ''' <summary>
    ''' Gives both grids one column captioned 请刷新 at width 160, by filling each with a query on
    ''' {列属性} whose only selected column is aliased to that caption.
    ''' </summary>
    Sub Atd45noDSUPgVSQ26(ByVal e As Foxtable.FormEventArgs)
        Dim sql As String = " select C AS 请刷新  from {列属性} where C='-1ewrw322##3-'  "
        ' i takes the values 1 and 2, which build the names 调拨单_Table1 and 调拨单_Table2.
        For i As Integer = 1 To 2
            OO_00oOO.Tables("调拨单_Table" & i).Fill(sql, True)
            OO_00oOO.Tables("调拨单_Table" & i).SetColVisibleWidth("请刷新|160")
        Next

    End Sub

    Sub A8IzWWblwfdWKq79u(ByVal e As Foxtable.ControlEventArgs)
        ' The drop-down entries are the ZTMC values of K3CloudZT, skipping rows where ZTMC is
        ' empty; the query handler later uses the chosen text to find the account row.
        e.Sender.ComboList = Oo_00oOO.DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")
    End Sub

    Sub ABRzDVnOPXG4AJUIT(ByVal e As Foxtable.ControlEventArgs)
        Dim period As String = e.Form.Controls("ComboBox2").value
        ' 某天 enables only the first picker and 某段时间 enables both; each clears both values, then
        ' reaches Case Else in the second Select and exits before any query, leaving the dates to
        ' the user. Every other choice disables both pickers because their dates are computed.
        Select Case period
            Case "某天"
                e.Form.Controls("DateTimePicker1").Enabled = True
                e.Form.Controls("DateTimePicker2").Enabled = False
                e.Form.Controls("DateTimePicker2").value = Nothing
                e.Form.Controls("DateTimePicker1").value = Nothing
            Case "某段时间"
                e.Form.Controls("DateTimePicker1").Enabled = True
                e.Form.Controls("DateTimePicker2").Enabled = True
                e.Form.Controls("DateTimePicker2").value = Nothing
                e.Form.Controls("DateTimePicker1").value = Nothing
            Case Else
                e.Form.Controls("DateTimePicker1").Enabled = False
                e.Form.Controls("DateTimePicker2").Enabled = False
        End Select


        ' This second pass fills the pickers for preset periods; only the branches that do not
        ' exit reach the Button1 click at the end.
        Select Case period
            Case "今天"
                e.Form.Controls("DateTimePicker1").Value = Date.Today
                e.Form.Controls("DateTimePicker2").Value = Date.Today
            Case "昨天"
                e.Form.Controls("DateTimePicker1").Value = Date.Today.AddDays(-1)
                e.Form.Controls("DateTimePicker2").Value = Date.Today.AddDays(-1)
            Case "本周"
                ' DayOfWeek counts Sunday as 0, so weeks run Sunday to Saturday; on a Wednesday
                ' (3) the range is today minus 3 days to today plus 3 days.
                e.Form.Controls("DateTimePicker1").Value = Date.Today.AddDays(0 - Date.Today.DayOfWeek)
                e.Form.Controls("DateTimePicker2").Value = Date.Today.AddDays(6 - Date.Today.DayOfWeek)
            Case "上周"
                ' This is the current week's range shifted back seven days.
                e.Form.Controls("DateTimePicker1").Value = Date.Today.AddDays(0 - Date.Today.DayOfWeek - 7)
                e.Form.Controls("DateTimePicker2").Value = Date.Today.AddDays(6 - Date.Today.DayOfWeek - 7)
            Case "本月"
                e.Form.Controls("DateTimePicker1").Value = Date.Today.AddDays(1 - Date.Today.Day)
                ' From the 1st, one month forward and one day back lands on the month's last day;
                ' for 15 March this gives 1 March to 31 March.
                e.Form.Controls("DateTimePicker2").Value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(1).AddDays(-1)
            Case "上月"
                ' For 15 March the start is 1 February, and the end, today minus 15 days, is the
                ' last day of February.
                e.Form.Controls("DateTimePicker1").Value = (Date.Today.AddDays(1 - Date.Today.Day)).AddMonths(-1)
                e.Form.Controls("DateTimePicker2").Value = Date.Today.AddDays(0 - Date.Today.Day)
            Case "本季度"
                ' For month 8, Floor(7/3) is 2; 2 times 3 plus 1 is 7, so the quarter runs from 1
                ' July to 30 September.
                Dim dtThisQ = New Date(Date.Today.Year, (Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1), 1)
                e.Form.Controls("DateTimePicker1").Value = dtThisQ
                e.Form.Controls("DateTimePicker2").Value = dtThisQ.AddMonths(3).AddDays(-1)
            Case "上季度"
                Dim dtThisQ = New Date(Date.Today.Year, (Math.Floor((Date.Today.Month - 1) / 3) * 3 + 1), 1)
                ' The start moves back three months and the end is the day before this quarter's
                ' start, so in August this gives 1 April to 30 June.
                e.Form.Controls("DateTimePicker1").Value = dtThisQ.AddMonths(-3)
                e.Form.Controls("DateTimePicker2").Value = dtThisQ.AddMonths(0).AddDays(-1)
            Case "近季度"
                ' This is a rolling window from the same day three months ago through today, not a
                ' calendar quarter.
                e.Form.Controls("DateTimePicker1").Value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker2").Value = Date.Today
            Case "本年度"
                Dim dt = New Date(Date.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker1").Value = dt
                e.Form.Controls("DateTimePicker2").Value = dt.AddMonths(12).AddDays(-1)
            Case "上年度"
                e.Form.Controls("DateTimePicker2").Value = Nothing
                Dim dt = New Date(Date.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker1").Value = dt
                e.Form.Controls("DateTimePicker2").Value = dt.AddMonths(12).AddDays(-1)
            Case "全部"
                e.Form.Controls("DateTimePicker2").Value = Nothing
                e.Form.Controls("DateTimePicker1").Value = Nothing
            Case Else
                ' Reached for 某天, 某段时间 and any unlisted value, so no query runs.
                Exit Sub
        End Select
        ' Runs the query for the dates just set.
        e.Form.Controls("Button1").PerformClick()
    End Sub


    ''' <summary>
    ''' Builds a date filter, finds login values for the chosen account, and loads the grids from
    ''' the service reply, timing the whole run.
    ''' </summary>
    Sub AoAT3YlarKp4gnEA5(ByVal e As Foxtable.ControlEventArgs)
        Dim t1 As Date = Date.Now

        Dim captions, fieldKeys, types, filter, formId, account, period As String
        Dim dr As DataRow
        Dim sJson As String
        Dim rd As Row

        Dim dtE As Date

        account = Foxtable.OO_00oOO.Forms("调拨单").Controls("ComboBox1").value

        OO_00oOO.Forms("调拨单").Controls("Label10").text = "正在读取【" & account & "】调拨单,请稍等..."
        ' Lets the form repaint the label before the service calls block the UI thread.
        Application.DoEvents()

        period = Foxtable.OO_00oOO.Forms("调拨单").Controls("ComboBox2").value
        ' 某天 matches DateTimePicker1 exactly and 全部 reads every date; every other choice uses both
        ' pickers as an inclusive range.
        If period = "某天" Then
            filter = "  FDate= '" & Foxtable.OO_00oOO.Forms("调拨单").Controls("DateTimePicker1").value & "'  "
        ElseIf period = "全部" Then
            filter = "  1=1  "
        Else
            filter = "  FDate>= '" & Foxtable.OO_00oOO.Forms("调拨单").Controls("DateTimePicker1").value & "' and FDate <= '" & Foxtable.OO_00oOO.Forms("调拨单").Controls("DateTimePicker2").value & "'   "
        End If

        If account = "" Then
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else
            ' Quotes in the account name are doubled so the Find expression stays valid; if no row
            ' matches, the Else branch below shows a message.
            dr = OO_00oOO.DataTables("K3CloudZT").Find("ztmc='" & account.Replace("'", "''") & "'")
            If dr Is Nothing = False Then

                ' With RadioButton1 checked, headers go to Table1 and the lower panel opens; in
                ' either mode the line query below fills Table2.
                If Foxtable.OO_00oOO.Forms("调拨单").Controls("RadioButton1").checked Then


                    Foxtable.OO_00oOO.Forms("调拨单").Controls("SplitContainer4").Panel2.Collapsed = False


                    formId = "STK_TransferDirect" '调拨方向表
                    ' fieldKeys, captions and types each hold 23 entries here, so a new field
                    ' needs a caption and a type code at the same position in all three lists.
                    fieldKeys = "FBillNo,FDocumentStatus,FStockOrgId.FNAME,FStockOutOrgId.FNAME,FDate,FBillTypeID.FNAME,FTransferBizType,FTransferDirect,FCreatorId.FNAME,FCreateDate,FNote,FSaleDeptId.FNAME,FSalerId.FNAME,FCustID.FNAME,FREMARK,F_BHR_Text,F_BHR_Date,F_BHR_Text1,F_BHR_Text2,F_BHR_Text3,F_BHR_Text4,F_BHR_Base1.FNAME,F_BHR_Text5"
                    captions = "  单据编号,单据状态,调入库存组织,调出库存组织,日期,单据类型,调拨类型,调拨方向,创建人,创建日期,备注,销售部门,销售员,对应客户,备注2,用户单位联系人,希望到货时间,调拨合同,用户单位联系电话,用户地址,用户单位名称,事业部,流程单据编号"
                    types = "C,C,C,C,D,C,C,C,C,D,C,C,C,C,C,C,D,C,C,C,C,C,C"


                    ' The account ID, user name and password come from the matched K3CloudZT row,
                    ' and the reply text goes straight to WEBAPI_analyze.
                    sJson = OO_00oOO.Functions.Execute("WEBAPI_read", dr("K3CloudZTID"), dr("K3CloudUSERNAME"), dr("K3CloudMM"), formId, fieldKeys, filter)
                    '不需要显示所有列
                    OO_00oOO.Functions.Execute("WEBAPI_analyze", "调拨单_Table1", captions, types, sJson)

                    Oo_00oOO.Tables("调拨单_Table1").SetColVisibleWidth("单据编号|80|日期|80|调拨合同|80|事业部|80|销售部门|80|销售员|90|单据类型|80|对应客户|80|调出库存组织|80|创建日期|80|创建人|80|备注|80|流程单据编号|80")
                    Oo_00oOO.Tables("调拨单_Table1").AutoSizeCols(2)
                End If




                formId = "STK_TransferDirect" '调拨方向表
                fieldKeys = "FBillNo,FDocumentStatus,FStockOrgId.FNAME,FStockOutOrgId.FNAME,FDate,FBillTypeID.FNAME,FTransferBizType,FTransferDirect,FCreatorId.FNAME,FCreateDate,FNote,FSaleDeptId.FNAME,FSalerId.FNAME,FCustID.FNAME,FREMARK,F_BHR_Text,F_BHR_Date,F_BHR_Text1,F_BHR_Text2,F_BHR_Text3,F_BHR_Text4,F_BHR_Base1.FNAME,F_BHR_Text5"
                ' The 16 line-level fields come after the 23 header fields, so each line row also
                ' carries its document's header values; captions and types get matching 16-entry
                ' tails.
                fieldKeys &= ",FMaterialId.FNUMBER,FMaterialName,FModel,FSrcStockId.FNAME,FDestStockId.FNAME,FUnitID.FNAME,FQty,FAuxPropId,FNoteEntry,FActQty,FTaxPrice,FAllAmount,FTaxRate,FConsignPrice,FTaxAmount,FConsignAmount"
                captions = "  单据编号,单据状态,调入库存组织,调出库存组织,日期,单据类型,调拨类型,调拨方向,创建人,创建日期,备注,销售部门,销售员,对应客户,备注2,用户单位联系人,希望到货时间,调拨合同,用户单位联系电话,用户地址,用户单位名称,事业部,流程单据编号"
                captions &= ",物料编码,物料名称,规格型号,调出仓库,调入仓库,单位,调拨数量,辅助属性,物料备注,实收数量,含税单价,价税合计,税率,单价,税额,金额"
                types = "C,C,C,C,D,C,C,C,C,D,C,C,C,C,C,C,D,C,C,C,C,C,C"
                types &= ",C,C,C,C,C,C,I,C,C,I,B,B,B,B,B,B"



                ' This second call runs in both modes.
                sJson = OO_00oOO.Functions.Execute("WEBAPI_read", dr("K3CloudZTID"), dr("K3CloudUSERNAME"), dr("K3CloudMM"), formId, fieldKeys, filter)
                '不需要显示所有列
                OO_00oOO.Functions.Execute("WEBAPI_analyze", "调拨单_Table2", captions, types, sJson)
                If Foxtable.OO_00oOO.Forms("调拨单").Controls("RadioButton1").checked Then

                    Oo_00oOO.Tables("调拨单_Table2").SetColVisibleWidth("单据编号|80|调拨合同|80|物料编码|90|物料名称|90|规格型号|90|调拨数量|90|调出仓库|90|调入仓库|90|物料备注|90|实收数量|90")

                    ' Table2 is narrowed to lines whose 单据编号 equals that of the current header
                    ' row; with no current row it stays unfiltered.
                    rd = Oo_00oOO.Tables("调拨单_Table1").Current
                    If rd Is Nothing = False Then
                        Oo_00oOO.Tables("调拨单_Table2").Filter = "[单据编号]='" & rd("单据编号") & "'"
                    End If
                Else
                    Foxtable.OO_00oOO.Forms("调拨单").Controls("SplitContainer4").Panel2.Collapsed = True

                    ' Without the header grid, Table2 shows header columns such as 日期 and 销售员 next
                    ' to each line.
                    Oo_00oOO.Tables("调拨单_Table2").SetColVisibleWidth("单据编号|80|日期|80|调拨合同|80|物料编码|90|物料名称|90|规格型号|90|调拨数量|90|调出仓库|90|调入仓库|90|物料备注|90|实收数量|90|事业部|80|销售部门|80|销售员|90|单据类型|80|对应客户|80|调出库存组织|80|创建日期|80|创建人|80|备注|80|流程单据编号|80")
                End If

                Oo_00oOO.Tables("调拨单_Table2").AutoSizeCols(2)

                dtE = Now
                ' Shows the seconds elapsed from t1, taken at the start of the handler, to the end
                ' of loading.
                OO_00oOO.Forms("调拨单").Controls("Label10").text = "耗时:" & (dtE - t1).TotalSeconds & "秒"
            Else
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If


        ' Runs on every path, including both message cases.
        RibbonMenu.StatusBar.Reset()

    End Sub

    Sub AyuMNYlWs1ZsHlr7M(ByVal e As Foxtable.ControlEventArgs)
        ' Reruns the query through Button1 with the current form settings.
        e.Form.Controls("Button1").PerformClick()

    End Sub

    Sub Ax7IaebgcpO7giYh7(ByVal e As Foxtable.ControlEventArgs)
        ' Reruns the query through Button1 with the current form settings.
        e.Form.Controls("Button1").PerformClick()
    End Sub


End Module
