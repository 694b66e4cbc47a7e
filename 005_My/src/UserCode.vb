' On form load, fills WEBAPI测试窗口_Table1 from a query that returns only a 请刷新 column, then shows
' that column at width 120.
Imports Foxtable

Partial Public Module UserCode
    Public Sub Aly52C9yNiPOGOfuM(ByVal e As Foxtable.FormEventArgs)
        '参数e中包含以下常用属性和对象:
        'sender
        'e.Form - 事件发生时所在的窗体
        '功能说明:窗体加载
        '请将要执行的相关代码写在下面
        Dim sql As String = " select C AS 请刷新  from {列属性} where C='-1ewrw322##3-'  "
        Tables("WEBAPI测试窗口_Table1").Fill(sql, True)
        Tables("WEBAPI测试窗口_Table1").SetColVisibleWidth("请刷新|120")


    End Sub

End Module
