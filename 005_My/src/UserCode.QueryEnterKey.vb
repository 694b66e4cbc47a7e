Imports Foxtable

Partial Public Module UserCode
    ''' <summary>
    ''' Runs Button1's click handling on the same form by calling PerformClick on it.
    ''' </summary>
    Public Sub AReWWsnKUCBhKbKrO(ByVal e As Foxtable.ControlEventArgs)
        '参数e中包含以下常用属性:
        'e.Form - 事件发生时所在的窗体
        '功能说明:查询区文本框回车事件
        '请将要执行的代码写在下面

        e.Form.Controls("Button1").PerformClick

    End Sub

End Module
