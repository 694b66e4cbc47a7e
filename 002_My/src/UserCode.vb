' Handles project events: on open, it copies account fields into shared Vars; on a main-table
' switch, it shows the form matching the table name; on a selection change, it recolors the
' Highlight style. Option Compare Text makes the name comparisons below case-insensitive.
Option Compare Text

Imports Foxtable

Public Module UserCode
    ' The account set of the first K3CloudZT row, which 综合查询 reads from these Vars.
    Public Sub AfterOpenProject()
        Dim dr = OO_00oOO.DataTables("K3CloudZT").Find("")
        ' When no row is found, the three Vars are left unset.
        If dr IsNot Nothing Then
            OO_00oOO.Vars("K3CloudZTID") = dr("K3CloudZTID")
            OO_00oOO.Vars("K3CloudUSERNAME") = dr("K3CloudUSERNAME")
            OO_00oOO.Vars("K3CloudMM") = dr("K3CloudMM")
        End If
    End Sub

    Public Sub MainTableChanged()
        ' Each name maps to one form, and a table named in no branch opens no form.
        If OO_00oOO.MainTable.Name = "WEB基础资料测试" Then
            OO_00oOO.Forms("WEBAPI测试窗口").Show(Int32.MaxValue, Int32.MaxValue)
        ElseIf OO_00oOO.MainTable.Name = "采购及入库订单" Then
            OO_00oOO.Forms("采购订单").Show(Int32.MaxValue, Int32.MaxValue)
        ElseIf OO_00oOO.MainTable.Name = "销售及出库订单" Then
            OO_00oOO.Forms("销售订单").Show(Int32.MaxValue, Int32.MaxValue)
        ElseIf OO_00oOO.MainTable.Name = "调拨单" Then
            OO_00oOO.Forms("调拨单").Show(Int32.MaxValue, Int32.MaxValue)
        ElseIf OO_00oOO.MainTable.Name = "综合查询" Then
            OO_00oOO.Forms("综合查询").Show(Int32.MaxValue, Int32.MaxValue)
        End If
    End Sub

    Public Sub AfterSelChange(e As Foxtable.CellRangeChangeEventArgs)

        Dim TableName As String = e.Table.Name
        ' Tables with no same-named entry in DataTables are skipped, so their highlight keeps its
        ' default colors.
        If OO_00oOO.DataTables.Contains(TableName) Then
            OO_00oOO.DataTables(TableName).SysStyles("Highlight").BackColor = System.Drawing.Color.LightSkyBlue
            OO_00oOO.DataTables(TableName).SysStyles("Highlight").ForeColor = System.Drawing.Color.Black
        End If

    End Sub
End Module
