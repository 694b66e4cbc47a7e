' When the current row changes, shows the detail rows in 综合查询_Table2 that share the current row's
' 单据编号, but only while both query tables have that column and RadioButton1 on the 综合查询 form is
' checked; the cell-drawing handler is empty.
Imports Foxtable
Namespace My
    Partial Friend Class MyApplication
    End Class
End Namespace
'请不要删除上面的My空间部分，否则你的工程可能会出现错误
Public Module UserCode
    '表格的重绘事件  
    Public Sub DrawCell(ByVal e As DrawCellEventArgs)

    End Sub

    '用户的当前行发生变化 
    Public Sub CurrentChanged(ByVal e As TableEventArgs)
        Dim tableName1 As String = "综合查询_Table1"
        Dim tableName2 As String = "综合查询_Table2"
        Dim ret As Integer
        ' ret is 0 when either table lacks the column, which stops the handler below.
        If DataTables(tableName1).DataCols.Contains("单据编号") = False OrElse DataTables(tableName2).DataCols.Contains("单据编号") = False Then
            ret = 0
        Else
            ret = 1
        End If
        If ret = 0 OrElse Forms("综合查询").Controls("RadioButton1").checked = False Then Return
        Dim row As Row = e.Table.Current
        If row Is Nothing = False Then
            ' For example, 单据编号 A001 gives the filter [单据编号]='A001'.
            Tables(tableName2).Filter = "[单据编号]='" & row("单据编号") & "'"
            Tables(tableName2).AutoSizeCols(2)
            Dim col As Foxtable.Col
            For Each col In Tables(tableName2).Cols
                ' Autosizing can make long text very wide, so each column is capped at 300.
                If col.Width > 300 Then
                    col.Width = 300
                End If
            Next
        End If
    End Sub

End Module
