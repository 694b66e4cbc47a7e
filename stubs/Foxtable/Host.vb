' Stand-in of the Foxtable host (not the Foxtable product): the global members that the parts call,
' opening a project, binding its handlers by name and calling its custom functions by name.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Foxtable

    ''' <summary>The host's global members, reachable unqualified through Imports Foxtable.</summary>
    Public Module OO_00oOO
        Public ReadOnly Tables As New Catalog(Of Table)
        Public ReadOnly DataTables As New Catalog(Of DataTable)
        Public ReadOnly Forms As New Catalog(Of ProjectForm)
        Public ReadOnly Functions As New FunctionCaller
        Public ReadOnly Vars As New VarStore
        Public Property MainTable As Table
    End Module

    ''' <summary>Named items, case-insensitive; a missing name raises an error that names it.</summary>
    Public Class Catalog(Of T)
        Inherits Dictionary(Of String, T)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Default Public Shadows Property Item(name As String) As T
            Get
                Dim value As T
                If TryGetValue(name, value) Then Return value
                Throw New KeyNotFoundException("找不到: " & name)
            End Get
            Set(value As T)
                MyBase.Item(name) = value
            End Set
        End Property

        Public Function Contains(name As String) As Boolean
            Return ContainsKey(name)
        End Function
    End Class

    Public Class VarStore
        Inherits Dictionary(Of String, Object)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Default Public Shadows Property Item(name As String) As Object
            Get
                Dim value As Object = Nothing
                TryGetValue(name, value)
                Return value
            End Get
            Set(value As Object)
                MyBase.Item(name) = value
            End Set
        End Property
    End Class

    Public Class FunctionCaller
        Public Function Execute(name As String, ParamArray args() As Object) As Object
            Return Project.CallFunction(name, args)
        End Function
    End Class

    Public NotInheritable Class Output
        Public Shared Sub Show(value As Object)
            ' Writes the value to the console, whereas Foxtable's Output.Show shows it in the
            ' command window's output area.
            Console.WriteLine(value)
        End Sub
    End Class

    Public NotInheritable Class HttpFunctions
        Public Shared Function CompressJson(json As JToken) As String
            Return json.ToString(Formatting.None)
        End Function
    End Class

    Public NotInheritable Class RibbonMenu
        Public Shared ReadOnly StatusBar As New StatusBar
    End Class

    Public Class StatusBar
        Public ReadOnly Strip As New StatusStrip
        Public ReadOnly ProgressBar As New ToolStripProgressBar With {.Visible = False}
        Private ReadOnly Label As New ToolStripStatusLabel

        Public Sub New()
            Strip.Items.AddRange({Label, ProgressBar})
        End Sub

        Public Property Message1 As String
            Get
                Return Label.Text
            End Get
            Set(value As String)
                Label.Text = value
            End Set
        End Property

        Public Sub Refresh()
            Strip.Refresh()
        End Sub

        Public Sub Reset()
            Label.Text = ""
            ProgressBar.Visible = False
        End Sub
    End Class

    ''' <summary>The open project: its data file, its definition (Project.xml) and the part assemblies.</summary>
    Public NotInheritable Class Project
        Public Shared DataSet As System.Data.DataSet
        Private Shared Definition As XElement
        Private Shared DataFile As String
        Private Shared ReadOnly Parts As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)

        Public Shared Sub Open(file As String)
            Definition = XElement.Load(file)
            DataFile = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(file)), Definition.@Data)
            DataSet = New System.Data.DataSet()
            DataSet.ReadXml(DataFile, System.Data.XmlReadMode.ReadSchema)
            Tables.Clear()
            DataTables.Clear()
            Forms.Clear()
            Vars.Clear()
            For Each t As System.Data.DataTable In DataSet.Tables
                AddTable(t.TableName, t)
            Next
            For Each e In Definition.<Table>
                Tables(e.@Name).Bind(e, e.@Part)
            Next
            For Each e In Definition.<Form>
                Forms(e.@Name) = New ProjectForm(e)
            Next
            RaiseProjectEvent("AfterOpenProject", Nothing)
        End Sub

        ''' <summary>Writes the project's data tables back to the data file.</summary>
        Public Shared Sub Save()
            DataSet.WriteXml(DataFile, System.Data.XmlWriteMode.WriteSchema)
        End Sub

        Friend Shared Function AddTable(name As String, base As System.Data.DataTable) As Table
            Dim dt As New DataTable(base)
            DataTables(name) = dt
            Tables(name) = New Table(name, dt)
            Return Tables(name)
        End Function

        Friend Shared Sub RaiseProjectEvent(name As String, e As Object)
            Dim events = Definition.<Events>.FirstOrDefault()
            If events?.Attribute(name) IsNot Nothing Then Invoke(events.@Part, events.Attribute(name).Value, e)
        End Sub

        Friend Shared Function CallFunction(name As String, args() As Object) As Object
            Dim mapped = Definition.<Function>.FirstOrDefault(Function(f) String.Equals(f.@Name, name, StringComparison.OrdinalIgnoreCase))
            Dim method = If(mapped Is Nothing, name, mapped.@Method)
            If FindMethod(Definition.@Functions, method) Is Nothing Then Throw New MissingMethodException("没有名为 " & name & " 的自定义函数")
            Return Invoke(Definition.@Functions, method, args)
        End Function

        ''' <summary>Calls method of the part's UserCode module, with e as its argument when it takes one.</summary>
        Friend Shared Function Invoke(part As String, method As String, e As Object) As Object
            Dim m = FindMethod(part, method)
            If m Is Nothing Then Throw New MissingMethodException(part & ".UserCode", method)
            Try
                Return m.Invoke(Nothing, If(m.GetParameters().Length = 0, Nothing, New Object() {e}))
            Catch ex As TargetInvocationException
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Return Nothing
            End Try
        End Function

        Private Shared Function FindMethod(part As String, method As String) As MethodInfo
            Dim t As Type = Nothing
            If Not Parts.TryGetValue(part, t) Then
                t = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(GetType(Project).Assembly.Location), part & ".dll")).GetType("UserCode", True)
                Parts(part) = t
            End If
            Return t.GetMethod(method, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.IgnoreCase)
        End Function
    End Class

    Friend NotInheritable Class Program
        <STAThread>
        Shared Sub Main(args() As String)
            If args.Length = 0 Then
                Console.Error.WriteLine("usage: Foxtable.exe <project file> [function [arg ...]]")
                Environment.Exit(2)
            End If
            Project.Open(args(0))
            If args.Length > 1 Then
                Console.WriteLine(Functions.Execute(args(1), args.Skip(2).Cast(Of Object).ToArray()))
                Return
            End If
            Application.Run(New MainWindow())
        End Sub
    End Class

    ''' <summary>The main window: a tab with an editable grid for each of the project's data tables, and a
    ''' button that adds a row to the shown one.</summary>
    Public Class MainWindow
        Inherits Form

        Public ReadOnly Tabs As New TabControl With {.Dock = DockStyle.Fill}

        Public Sub New()
            Text = "Foxtable"
            Size = New Size(1000, 700)
            For Each t As System.Data.DataTable In Project.DataSet.Tables
                Dim page As New TabPage(t.TableName) With {.Name = t.TableName}
                Tables(t.TableName).Grid.AllowUserToAddRows = False
                page.Controls.Add(Tables(t.TableName).Grid)
                Tabs.TabPages.Add(page)
            Next
            Dim tools As New ToolStrip()
            tools.Items.Add("增加行", Nothing, Sub() MainTable.AddNew())
            Controls.Add(Tabs)
            Controls.Add(tools)
            Controls.Add(RibbonMenu.StatusBar.Strip)
            MainTable = Tables(Tabs.TabPages(0).Name)
            AddHandler Tabs.SelectedIndexChanged,
                Sub()
                    CommitEdits()
                    MainTable = Tables(Tabs.SelectedTab.Name)
                    Project.RaiseProjectEvent("MainTableChanged", Nothing)
                End Sub
            AddHandler FormClosing, Sub() CommitEdits()
            AddHandler FormClosed, Sub() Project.Save()
        End Sub

        Private Sub CommitEdits()
            For Each t As System.Data.DataTable In Project.DataSet.Tables
                Tables(t.TableName).CommitEdits()
            Next
        End Sub
    End Class
End Namespace
