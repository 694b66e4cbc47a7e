Imports Foxtable

Partial Public Module UserCode
    ''' <summary>
    ''' Fills the sending control's drop-down list with the ZTMC values from the K3CloudZT table,
    ''' skipping empty ones, sorted by ZTMC.
    ''' </summary>
    Public Sub AXj9S4Gkw0Ip4kirK(ByVal e As Foxtable.ControlEventArgs)
        '参数e中包含以下常用属性:
        'e.Form - 事件发生时所在的窗体

        '功能说明:窗体加载后需要对下拉列表控件添加内容
        '请将要执行的相关代码写在下面
        e.Sender.ComboList = DataTables("K3CloudZT").GetComboListString("ZTMC", "ZTMC<>''", "ZTMC")

    End Sub

End Module
