Imports Foxtable

Partial Public Module UserCode
    ''' <summary>
    ''' Shows the 金蝶云往来业务编码添加 form when this event fires; nothing from the event arguments is used.
    ''' </summary>
    Public Sub Axbm31hOykQBV21hE(ByVal e As Foxtable.ControlEventArgs)
        '参数e中包含以下常用属性:
        'e.Form - 事件发生时所在的窗体
        '功能说明:往来业务编码添加查询界面按钮
        '请将要执行的相关代码写在下面
        Forms("金蝶云往来业务编码添加").Show()

    End Sub

End Module
