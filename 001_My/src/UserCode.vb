' When a table's current row changes, filters 采购订单_Table2 to rows sharing that row's 单据编号, but
' only if both tables have that column and RadioButton1 on 采购订单 is checked.
Imports Foxtable
Public Module UserCode


    Sub CurrentChanged(ByVal e As TableEventArgs)
        Dim Table1_name = "采购订单_Table1" '第1个采购订单的父子窗体对应的表名
        Dim Table2_name = "采购订单_Table2" '第2个采购订单的父子窗体对应的表名

        '是否包含单据编号
        Dim hasBillNo As Integer
        If DataTables(Table1_name).DataCols.Contains("单据编号") AndAlso DataTables(Table2_name).DataCols.Contains("单据编号") Then
            hasBillNo = 1
        Else
            hasBillNo = 0
        End If

        '是否工程项目模式
        If hasBillNo = 0 OrElse (Not Forms("采购订单").Controls("RadioButton1").checked) Then Exit Sub

        Dim dr As Row
        dr = e.Table.Current '获取当前行
        If dr IsNot Nothing Then '设置父子窗体的过滤

            ' Appending "" turns a null bill number into an empty string, and doubling single
            ' quotes keeps a value like A'1 a valid filter literal.
            Tables(Table2_name).Filter = "[单据编号]='" & (dr("单据编号") & "").Replace("'", "''") & "'"
            Tables(Table2_name).AutoSizeCols(2)
        End If
    End Sub
End Module
