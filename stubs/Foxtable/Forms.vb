' Stand-in of the Foxtable host (not the Foxtable product): the project's forms, built from the project
' definition on first use, and the controls with the members that the parts read late-bound.
Namespace Foxtable

    Public Class ProjectForm
        Public ReadOnly Name As String
        Public Window As Form
        Private ReadOnly Definition As XElement

        Public Sub New(definition As XElement)
            Me.Definition = definition
            Name = definition.@Name
        End Sub

        Public Sub Show()
            Show(-1, -1)
        End Sub

        ''' <summary>Opens the form at x, y, kept inside the screen.</summary>
        Public Sub Show(x As Integer, y As Integer)
            If Window Is Nothing OrElse Window.IsDisposed Then Build()
            If x >= 0 Then
                Dim area = Screen.PrimaryScreen.WorkingArea
                Window.StartPosition = FormStartPosition.Manual
                Window.Location = New Point(Math.Max(0, Math.Min(x, area.Right - Window.Width)), Math.Max(0, Math.Min(y, area.Bottom - Window.Height)))
            End If
            Window.Show()
            Window.Activate()
        End Sub

        ''' <summary>The control of that name anywhere on the form.</summary>
        Public Function Controls(controlName As String) As Object
            Dim found = Window.Controls.Find(controlName, True)
            If found.Length = 0 Then Throw New KeyNotFoundException("窗口 " & Name & " 中没有控件 " & controlName)
            Return found(0)
        End Function

        Private Sub Build()
            Window = New Form With {.Name = Name, .Text = Name, .Size = New Size(1100, 700)}
            AddChildren(Window, Definition, Definition.@Part)
            If Definition.@AfterLoad IsNot Nothing Then Project.Invoke(Definition.@Part, Definition.@AfterLoad, New FormEventArgs(Me))
        End Sub

        ''' <summary>Simple controls flow in a strip along the top; a tab control, split container or
        ''' table fills the rest.</summary>
        Private Sub AddChildren(container As Control, definition As XElement, part As String)
            Dim strip As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
            For Each child In definition.Elements()
                Dim control = Create(child, If(child.@Part, part))
                If TypeOf control Is System.Windows.Forms.SplitContainer OrElse TypeOf control Is TabControl OrElse TypeOf control Is DataGridView Then
                    control.Dock = DockStyle.Fill
                    container.Controls.Add(control)
                Else
                    strip.Controls.Add(control)
                End If
            Next
            If strip.Controls.Count > 0 Then container.Controls.Add(strip)
        End Sub

        Private Function Create(definition As XElement, part As String) As Control
            Dim control As Control
            Select Case definition.Name.LocalName
                Case "Label" : control = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
                Case "ComboBox" : control = New ComboBox With {.ComboList = definition.@List}
                Case "TextBox" : control = New TextBox
                Case "DateTimePicker" : control = New DateTimePicker With {.Width = 110}
                Case "RadioButton" : control = New RadioButton With {.AutoSize = True}
                Case "CheckBox" : control = New CheckBox With {.AutoSize = True}
                Case "Button" : control = New Button With {.AutoSize = True}
                Case "SplitContainer"
                    Dim split As New SplitContainer With {.Orientation = Orientation.Horizontal}
                    Dim panels = {split.Panel1, DirectCast(split, System.Windows.Forms.SplitContainer).Panel2}
                    For i = 0 To Math.Min(1, definition.Elements().Count() - 1)
                        Dim child = definition.Elements()(i)
                        Dim inner = Create(child, If(child.@Part, part))
                        inner.Dock = DockStyle.Fill
                        panels(i).Controls.Add(inner)
                    Next
                    control = split
                Case "TabControl"
                    Dim tabs As New TabControl
                    For Each page In definition.<TabPage>
                        Dim tabPage As New TabPage(page.@Text)
                        AddChildren(tabPage, page, If(page.@Part, part))
                        tabs.TabPages.Add(tabPage)
                    Next
                    control = tabs
                Case "Table"
                    Dim table = Project.AddTable(Name & "_" & definition.@Name, New System.Data.DataTable(Name & "_" & definition.@Name))
                    table.Grid.AllowUserToAddRows = False
                    table.Bind(definition, part)
                    control = table.Grid
                Case Else
                    Throw New NotSupportedException(definition.Name.LocalName)
            End Select
            control.Name = If(definition.@Name, "")
            If definition.@Text IsNot Nothing Then control.Text = definition.@Text
            If definition.@Checked = "True" Then CallByName(control, "Checked", CallType.Set, True)
            For Each a In definition.Attributes()
                Dim handlerEvent = control.GetType().GetEvent(a.Name.LocalName)
                If handlerEvent IsNot Nothing AndAlso handlerEvent.EventHandlerType Is GetType(EventHandler) Then
                    handlerEvent.AddEventHandler(control, New EventHandler(Sub(s, e) Project.Invoke(part, a.Value, New ControlEventArgs(Me, s))))
                End If
            Next
            Return control
        End Function
    End Class

    ''' <summary>Value is its text; ComboList sets its choices; ValueChanged fires when a value is chosen or typed.</summary>
    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox
        Public Event ValueChanged As EventHandler
        Private Committed As String = ""
        Private Filling As Boolean

        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = CStr(value)
                Commit()
            End Set
        End Property

        Public Property ComboList As String
            Get
                Return String.Join("|", Items.Cast(Of Object))
            End Get
            Set(value As String)
                Dim keep = Text
                Filling = True
                Items.Clear()
                If value <> "" Then Items.AddRange(value.Split("|"c))
                Text = keep
                Filling = False
            End Set
        End Property

        ''' <summary>Mono opens no list while it is empty, so a list that the DropDown handler filled opens now.</summary>
        Protected Overrides Sub OnDropDown(e As EventArgs)
            Dim wasEmpty = Items.Count = 0
            MyBase.OnDropDown(e)
            If wasEmpty AndAlso Items.Count > 0 AndAlso IsHandleCreated Then BeginInvoke(New Action(Sub() DroppedDown = True))
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            Commit()
        End Sub

        Protected Overrides Sub OnValidated(e As EventArgs)
            MyBase.OnValidated(e)
            Commit()
        End Sub

        Private Sub Commit()
            If Filling OrElse Text = Committed Then Return
            Committed = Text
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Value is its text; EnterKey fires when Enter is pressed in it.</summary>
    Public Class TextBox
        Inherits System.Windows.Forms.TextBox
        Public Event EnterKey As EventHandler

        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = CStr(value)
            End Set
        End Property

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.Enter Then RaiseEvent EnterKey(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Value is the chosen date, or Nothing when blank (as it starts).</summary>
    Public Class DateTimePicker
        Inherits System.Windows.Forms.DateTimePicker
        Private Blank As Boolean = True

        Public Sub New()
            Format = DateTimePickerFormat.Custom
            CustomFormat = " "
        End Sub

        Public Shadows Property Value As Object
            Get
                ' The WinForms Value is always a DateTime that keeps its time of day. This one
                ' gives Nothing while the picker is blank, and otherwise only the date part.
                Return If(Blank, Nothing, CObj(MyBase.Value.Date))
            End Get
            Set(value As Object)
                Blank = value Is Nothing
                If Not Blank Then MyBase.Value = CDate(value)
                CustomFormat = If(Blank, " ", "yyyy-MM-dd")
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnValueChanged(e As EventArgs)
            Blank = False
            CustomFormat = "yyyy-MM-dd"
            MyBase.OnValueChanged(e)
        End Sub
    End Class

    ''' <summary>PerformClick clicks it even while its tab page is not shown.</summary>
    Public Class Button
        Inherits System.Windows.Forms.Button

        ''' <summary>
        ''' OnClick runs at once here, even while the button is disabled, and the active control is
        ''' not validated first. The WinForms PerformClick clicks only when the button can be
        ''' selected, which needs it to be visible and enabled, and only after that validation
        ''' passes.
        ''' </summary>
        Public Shadows Sub PerformClick()
            OnClick(EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Panel2.Collapsed shows or hides the second panel.</summary>
    Public Class SplitContainer
        Inherits System.Windows.Forms.SplitContainer

        ''' <summary>
        ''' Through this type, Panel2 gives only Collapsed, which reads and writes Panel2Collapsed.
        ''' The WinForms property returns the SplitterPanel itself, so Create casts to the base
        ''' class before it adds child controls to the second panel.
        ''' </summary>
        Public Shadows ReadOnly Property Panel2 As PanelState
            Get
                Return New PanelState(Me)
            End Get
        End Property

        Public Class PanelState
            Private ReadOnly Owner As SplitContainer

            Public Sub New(owner As SplitContainer)
                Me.Owner = owner
            End Sub

            Public Property Collapsed As Boolean
                Get
                    Return Owner.Panel2Collapsed
                End Get
                Set(value As Boolean)
                    Owner.Panel2Collapsed = value
                End Set
            End Property
        End Class
    End Class
End Namespace
