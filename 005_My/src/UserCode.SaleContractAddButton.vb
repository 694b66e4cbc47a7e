Imports Foxtable

Partial Public Module UserCode
    Public Sub ASZgNzHxsXIhby4Ud(ByVal e As Foxtable.ControlEventArgs)
        '参数e中包含以下常用属性:
        'e.Form - 事件发生时所在的窗体
        '功能说明:销售合同号 采购合同号添加按钮
        '请将要执行的相关代码写在下面
        Forms.Item("金蝶云销售合同号添加").Show()

    End Sub


End Module
