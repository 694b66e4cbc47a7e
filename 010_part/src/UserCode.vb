' Event handlers for the 综合查询 form that pick a document type and a date range, then query remote
' document data into two grids. Most control handlers end by clicking Button1, so the query itself
' runs in AGbeuBNtDtlpILGdO. That handler reads field definitions from 金蝶云关联表字段说明 and builds a
' field list and a filter. It passes them to the WEBAPI_read function, whose result goes to
' WEBAPI_analyze to fill 综合查询_Table1 (main fields) and 综合查询_Table2 (detail fields). Option Compare
' Text makes the string comparisons below case-insensitive.
Option Compare Text
Imports Foxtable

Public Module UserCode
    '仅仅更新一次列宽
    Public Sub AekQXAbKAz51OJ0Pu(ByVal e As Foxtable.FormEventArgs)
        Dim sql As String
        sql = " select C AS 请刷新 " & " from {列属性} where C='-1ewrw322##3-'  "
        ' Index 1 and 2 reach the two grids 综合查询_Table1 and 综合查询_Table2 by their name suffix.
        For my_i As Int32 = 1 To 2
            Foxtable.OO_00oOO.Tables("综合查询_Table" & my_i).Fill(sql, True) '用接口填充
            Foxtable.OO_00oOO.Tables("综合查询_Table" & my_i).SetColVisibleWidth("请刷新|160") '调整宽度
            Foxtable.OO_00oOO.DataTables("综合查询_Table" & my_i).AddUserStyle("a", Drawing.Color.PowderBlue, Drawing.Color.Black)

        Next
    End Sub

    '查找字段，模糊匹配上键盘手动输入VALUE后执行
    Public Sub Aq64jPyqLiO0QApCP(ByVal e As Foxtable.ControlEventArgs)
        '前端是用的combobox 就这样写

        e.Form.Controls("Button1").PerformClick()

    End Sub

    '查找字段，模糊匹配后执行
    Public Sub Aypp6qW3Kh86z98xm(ByVal e As Foxtable.ControlEventArgs)
        '前端是用的textbox  的话 就只能这样写了 在下面的代码里容易报错
        e.Form.Controls("Button1").PerformClick()

    End Sub

    Public Sub AGbeuBNtDtlpILGdO(ByVal e As Foxtable.ControlEventArgs)
        '按钮事件
        Dim start As Date = Date.Now
        Dim 单据名称 As String = Foxtable.OO_00oOO.Forms("综合查询").Controls("ComboBox1").VALUE
        Dim 日期类型 As String = Foxtable.OO_00oOO.Forms("综合查询").Controls("ComboBox2").value
        Dim 字段类型 As String
        Dim 单据标识名 As Integer
        ' Starts true, so the 备注 clauses below can each be joined with "and".
        Dim 过滤字符串 As String = "  1=1  "
        Dim 来源文件 As String
        Dim 标题字符串 As String
        Dim 显示字段字符串 As String
        Dim 明细列 As List(Of Foxtable.DataRow)
        ' No date filter is built for 供应商银行账号, nor for 全部 (both pickers empty).
        If 单据名称 <> "供应商银行账号" AndAlso 日期类型 <> "全部" Then
            ' 某天 filters on a single date by equality. Every other type that reaches here, presets
            ' included, uses an inclusive range from picker1 to picker2. Picker values are joined
            ' into the filter as quoted text.
            If 日期类型 = "某天" Then
                过滤字符串 = "  FDate= '" & Foxtable.OO_00oOO.Forms("综合查询").Controls("DateTimePicker1").value & "'  "
            Else
                过滤字符串 = "  FDate>= '" & Foxtable.OO_00oOO.Forms("综合查询").Controls("DateTimePicker1").value & "' and FDate <= '" & Foxtable.OO_00oOO.Forms("综合查询").Controls("DateTimePicker2").value & "'   "
            End If

        End If

        ' Looks up the document's row by its name and the current account ID variable. Single
        ' quotes in the name are doubled so the filter expression stays valid. If no row matches,
        ' nothing is queried and both grids keep their previous contents.
        Dim 格式行 As Foxtable.DataRow
        格式行 = Foxtable.OO_00oOO.DataTables("金蝶云单据查询主表").Find("单据名称='" & Replace(单据名称, "'", "''") & "' AND 账套标识名='" & Foxtable.OO_00oOO.Vars("K3CloudZTID") & "'")
        If (Not 格式行 Is Nothing) Then
            来源文件 = 格式行("单据标识名")
            单据标识名 = 格式行("ID")
            ' RadioButton1 selects the two-grid view: main-table fields go to Table1 and detail
            ' fields to Table2, with FBillNo and FNumber in both. Otherwise only Table2 is filled,
            ' with all visible fields.
            If Foxtable.OO_00oOO.Forms("综合查询").Controls("RadioButton1").checked Then
                e.Form.Controls("SplitContainer2").Panel2.Collapsed = False '显示分隔条
                Dim 显示列 As List(Of Foxtable.DataRow) = OO_00oOO.DataTables("金蝶云关联表字段说明").Select("[DJID] =" & 单据标识名 & " And [是否显示]=TRUE AND ([是否主表字段]=true  or [字段名]='FBillNo'  or [字段名]='FNumber'      ) ")
                明细列 = OO_00oOO.DataTables("金蝶云关联表字段说明").Select("[DJID] =" & 单据标识名 & " And [是否显示]=TRUE AND ([是否主表字段]=false or [字段名]='FBillNo'  or [字段名]='FNumber'      ) ")
                ' Each list is built by appending "," and trimming commas. For example, empty plus
                ' "单据编号" gives ",单据编号", which trims to "单据编号"; the next row then gives "单据编号,日期".
                ' The three lists stay aligned position by position, one entry per selected row.
                For Each 显示行 As Foxtable.DataRow In 显示列
                    标题字符串 = (标题字符串 & "," & 显示行("字段标题")).TRIM(",")

                    ' A non-empty 关联名称 turns the field into the dotted form 字段名.关联名称, and the LIKE
                    ' clause below uses the same dotted form.
                    If 显示行("关联名称") <> "" Then
                        显示字段字符串 = (显示字段字符串 & "," & 显示行("字段名") & "." & 显示行("关联名称")).TRIM(",")
                    Else
                        显示字段字符串 = (显示字段字符串 & "," & 显示行("字段名")).TRIM(",")
                    End If
                    字段类型 = (字段类型 & "," & 显示行("字段类型")).TRIM(",")
                    ' A non-empty 备注 becomes a contains-match: it is wrapped in % wildcards and
                    ' joined to the running filter with "and".
                    If 显示行("备注") <> "" Then
                        If 显示行("关联名称") <> "" Then
                            过滤字符串 = 过滤字符串 & " and " & 显示行("字段名") & "." & 显示行("关联名称") & " like '%" & 显示行("备注") & "%' "
                        Else
                            过滤字符串 = 过滤字符串 & " and " & 显示行("字段名") & " like '%" & 显示行("备注") & "%' "
                        End If
                    End If
                Next
                ' The account ID, user name and password variables, plus the source identifier,
                ' field list and filter, go to WEBAPI_read. Its string result is passed unchanged
                ' to WEBAPI_analyze along with the target grid name, the titles and the types.
                Dim 明细单据结论集 As String = OO_00oOO.Functions.Execute("WEBAPI_read", OO_00oOO.Vars("K3CloudZTID"), OO_00oOO.Vars("K3CloudUSERNAME"), OO_00oOO.Vars("K3CloudMM"), 来源文件, 显示字段字符串, 过滤字符串)
                OO_00oOO.Functions.Execute("WEBAPI_analyze", "综合查询_Table1", 标题字符串, 字段类型, 明细单据结论集)

                For Each my_Col As Foxtable.Col In OO_00oOO.Tables("综合查询_Table1").Cols
                    ' Caps every column of the main grid at width 300 after loading.
                    If my_Col.Width > 300 Then my_Col.Width = 300
                Next
                ' Echoes the generated main-field lists to the output window.
                Foxtable.Output.Show("主表:")
                Foxtable.Output.Show(标题字符串)
                Foxtable.Output.Show(显示字段字符串)
                Foxtable.Output.Show(字段类型)
            Else
                e.Form.Controls("SplitContainer2").Panel2.Collapsed = True  '隐藏分隔条
                明细列 = OO_00oOO.DataTables("金蝶云关联表字段说明").Select("[DJID] =" & 单据标识名 & " And [是否显示]=TRUE  ")
            End If
            标题字符串 = ""
            显示字段字符串 = ""
            字段类型 = ""
            ' Builds the lists the same way as for the main fields, this time from 明细列.
            For Each 显示行 As Foxtable.DataRow In 明细列
                标题字符串 = (标题字符串 & "," & 显示行("字段标题")).TRIM(",")
                If 显示行("关联名称") <> "" Then
                    显示字段字符串 = (显示字段字符串 & "," & 显示行("字段名") & "." & 显示行("关联名称")).TRIM(",")
                Else
                    显示字段字符串 = (显示字段字符串 & "," & 显示行("字段名")).TRIM(",")
                End If
                字段类型 = (字段类型 & "," & 显示行("字段类型")).TRIM(",")
                If 显示行("备注") <> "" Then
                    If 显示行("关联名称") <> "" Then
                        过滤字符串 = 过滤字符串 & " and " & 显示行("字段名") & "." & 显示行("关联名称") & " like '%" & 显示行("备注") & "%' "
                    Else
                        过滤字符串 = 过滤字符串 & " and " & 显示行("字段名") & " like '%" & 显示行("备注") & "%' "
                    End If
                End If

            Next
            ' Same call sequence as the main query, this time aimed at 综合查询_Table2.
            Dim 单据结论集 As String = OO_00oOO.Functions.Execute("WEBAPI_read", OO_00oOO.Vars("K3CloudZTID"), OO_00oOO.Vars("K3CloudUSERNAME"), OO_00oOO.Vars("K3CloudMM"), 来源文件, 显示字段字符串, 过滤字符串)
            OO_00oOO.Functions.Execute("WEBAPI_analyze", "综合查询_Table2", 标题字符串, 字段类型, 单据结论集)
            Foxtable.Output.Show("明细表:")
            Foxtable.Output.Show(标题字符串)
            Foxtable.Output.Show(显示字段字符串)
            Foxtable.Output.Show(字段类型)

            For Each my_Col As Foxtable.Col In OO_00oOO.Tables("综合查询_Table2").Cols
                If my_Col.Width > 300 Then my_Col.Width = 300
            Next
        End If

    End Sub

    '日期选择 选择完毕后执行
    Public Sub A1NQrzHG0cCnlBqol(ByVal e As Foxtable.ControlEventArgs)
        ' 某天 and 某段时间 enable the pickers for manual entry and clear them. Every other choice
        ' disables both pickers, so preset dates can only be changed by choosing another type.
        Dim myType As String = e.Form.Controls("ComboBox2").value
        If myType = "某天" Then
            e.Form.Controls("DateTimePicker1").Enabled = True
            e.Form.Controls("DateTimePicker2").Enabled = False
            e.Form.Controls("DateTimePicker2").value = Nothing
            e.Form.Controls("DateTimePicker1").value = Nothing
        ElseIf myType = "某段时间" Then
            e.Form.Controls("DateTimePicker1").Enabled = True
            e.Form.Controls("DateTimePicker2").Enabled = True
            e.Form.Controls("DateTimePicker2").value = Nothing
            e.Form.Controls("DateTimePicker1").value = Nothing
        Else
            e.Form.Controls("DateTimePicker1").Enabled = False
            e.Form.Controls("DateTimePicker2").Enabled = False
        End If

        ' Each preset fills both pickers and falls through to click Button1. 某天, 某段时间 and unknown
        ' values hit Case Else and return without querying, leaving the user to pick dates.
        Select Case myType
            Case "今天"
                e.Form.Controls("DateTimePicker1").value = Date.Today
                e.Form.Controls("DateTimePicker2").value = Date.Today
            Case "昨天"
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(-1)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(-1)
            Case "本周"
                ' DayOfWeek counts Sunday as 0, so weeks run Sunday to Saturday. On a Wednesday
                ' (3) this gives today-3 and today+3.
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek)
            Case "上周"
                ' The same Sunday-to-Saturday span, moved back 7 days.
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(0 - Date.Today.DayOfWeek - 7)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(6 - Date.Today.DayOfWeek - 7)
            Case "本月"
                ' AddDays(1 - Day) gives the first of the month; on the 15th it is AddDays(-14).
                ' Adding a month and subtracting a day gives the last day, whatever the month's
                ' length.
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(1 - Date.Today.Day)
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(1).AddDays(-1)
            Case "上月"
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(-1)
                ' AddDays(-Day) lands on the last day of the previous month.
                e.Form.Controls("DateTimePicker2").value = Date.Today.AddDays(0 - Date.Today.Day)
            Case "本季度"
                ' Integer division maps a month to its quarter's first month. May (5) gives
                ' (4\3)*3+1 = 4, so the range is April 1 to June 30.
                Dim 本季度第一天 As Date = New Date(Date.Today.Year, ((Date.Today.Month - 1) \ 3) * 3 + 1, 1)
                e.Form.Controls("DateTimePicker1").value = 本季度第一天
                e.Form.Controls("DateTimePicker2").value = 本季度第一天.AddMonths(3).AddDays(-1)
            Case "上季度"
                Dim 本季度第一天 As Date = New Date(Date.Today.Year, ((Date.Today.Month - 1) \ 3) * 3 + 1, 1)
                ' In January the quarter starts on Jan 1, so AddMonths gives Oct 1 to Dec 31 of
                ' the previous year.
                e.Form.Controls("DateTimePicker1").value = 本季度第一天.AddMonths(-3)
                e.Form.Controls("DateTimePicker2").value = 本季度第一天.AddMonths(0).AddDays(-1)
            Case "近季度"
                ' A rolling window from three months before today up to today.
                e.Form.Controls("DateTimePicker1").value = Date.Today.AddMonths(-3)
                e.Form.Controls("DateTimePicker2").value = Date.Today
            Case "本年度"
                Dim 本年度第一天 As Date = New Date(Date.Today.Year, 1, 1)
                e.Form.Controls("DateTimePicker1").value = 本年度第一天
                e.Form.Controls("DateTimePicker2").value = 本年度第一天.AddMonths(12).AddDays(-1)
            Case "上年度"
                e.Form.Controls("DateTimePicker2").value = Nothing
                Dim 上年度第一天 As Date = New Date(Date.Today.Year - 1, 1, 1)
                e.Form.Controls("DateTimePicker1").value = 上年度第一天
                e.Form.Controls("DateTimePicker2").value = 上年度第一天.AddMonths(12).AddDays(-1)
            Case "全部"
                ' 全部 clears both pickers, and the button handler then builds no date filter.
                e.Form.Controls("DateTimePicker2").value = Nothing
                e.Form.Controls("DateTimePicker1").value = Nothing
            Case Else
                Return
        End Select
        e.Form.Controls("Button1").PerformClick()
    End Sub

    '日期类型
    Public Sub AQBWNvs2MHseYpnMB(ByVal e As Foxtable.ControlEventArgs)
        ' Reruns the query with the current selections.
        e.Form.Controls("Button1").PerformClick()
    End Sub

    '单据名称  选择后执行
    Public Sub A6AfJ2orF5rU45ThW(ByVal e As Foxtable.ControlEventArgs)
        ' Rebuilds the dropdown each time this runs, using 单据名称 values from master rows whose
        ' 单据标识名 is not empty. Documents without a source identifier cannot be chosen.
        e.Sender.ComboList = Foxtable.OO_00oOO.DataTables("金蝶云单据查询主表").GetComboListString("单据名称",
"单据标识名<>''", "")
    End Sub
End Module
