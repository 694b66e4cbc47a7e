' Sets defaults for new material rows, limits unit and attribute edits to fixed drop-down choices,
' and fills the group code from the product-line mapping table whenever the BOM code or product
' line changes.
Option Compare Text
Imports System.Windows.Forms
Imports System.Data
Imports Foxtable
Imports Foxtable.Database
Imports Foxtable.Entity


Public Module UserCode
    Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
        If e.Col.Name = "基本单位" Then
            e.Col.ComboList = "PCS|套"
        End If
        If e.Col.Name = "物料属性" Then
            e.Col.ComboList = "外购|服务"
        End If
    End Sub


    '在Grid控件中修改数据时发生，Grid控件初始化完成后，再在Grid控件上修改数据时发生
    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        If e.DataCol.Name = "BOM编码" OrElse e.DataCol.Name = "产品线" Then
            If e.DataRow("产品线") <> "" Then
                Dim row As Foxtable.DataRow
                ' Single quotes are doubled so that a product line such as O'Brien still forms a
                ' valid filter literal.
                row = DataTables("金蝶云产品线对照表").Find("产品线 = " & "'" & Replace(e.DataRow("产品线"), "'", "''") & "'", "", 0)
                If row IsNot Nothing Then
                    e.DataRow("分组代码") = row("金蝶云产品前缀")
                Else
                    ' An unmapped product line clears the group code instead of leaving a stale
                    ' prefix.
                    e.DataRow("分组代码") = Nothing
                End If
            Else
                e.DataRow("分组代码") = Nothing
            End If


        End If
    End Sub

    '新行被添加以后发生，不管是通过程序添加，还是通过用户在表格上添加都发生
    Public Sub DataRowAdding(ByVal e As Foxtable.DataRowEventArgs)
        ' The defaults match entries in the drop-down lists set in PrepareEdit.
        e.DataRow("产品线") = "H3C"
        e.DataRow("物料属性") = "外购"
        e.DataRow("基本单位") = "PCS"
    End Sub

End Module
