' Stand-in of the Foxtable host (not the Foxtable product): tables (grids over data tables), their
' columns, the SQL that fills them, and the event arguments of the table and control events.
Imports System.Text.RegularExpressions

Namespace Foxtable

    Public Class Table
        Public ReadOnly DataTable As DataTable
        Public ReadOnly Grid As New TableGrid With {.Dock = DockStyle.Fill, .BindingContext = New BindingContext()}
        Private ReadOnly TableName As String
        Private ReadOnly Handlers As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
        Private View As System.Data.DataView
        Private CurrentIndex As Integer = -1

        Public Sub New(name As String, dt As DataTable)
            TableName = name
            DataTable = dt
            dt.Table = Me
            BindView()
            AddHandler Grid.CurrentCellChanged, AddressOf OnCurrentCellChanged
            AddHandler Grid.SelectionChanged, Sub() Project.RaiseProjectEvent("AfterSelChange", New CellRangeChangeEventArgs(Me))
            AddHandler Grid.CellBeginEdit, Sub(s, e) Raise("PrepareEdit", New RowColEventArgs(Me, New Col(Me, Grid.Columns(e.ColumnIndex))))
            AddHandler Grid.EditingControlShowing, AddressOf OfferComboList
            AddHandler Grid.CellPainting, Sub() Raise("DrawCell", New DrawCellEventArgs(Me))
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return TableName
            End Get
        End Property

        ''' <summary>Binds the table's events to the handlers that the project definition names.</summary>
        Friend Sub Bind(definition As XElement, part As String)
            For Each a In definition.Attributes()
                Handlers(a.Name.LocalName) = {part, a.Value}
            Next
            AddHandler DataTable.Base.ColumnChanged, Sub(s, e) Raise("DataColChanged", New DataColEventArgs(Me, New DataCol(DataTable, e.Column), New DataRow(e.Row)))
            AddHandler DataTable.Base.TableNewRow, Sub(s, e) Raise("DataRowAdding", New DataRowEventArgs(Me, New DataRow(e.Row)))
        End Sub

        Private Sub Raise(name As String, e As Object)
            Dim handler As String() = Nothing
            If Handlers.TryGetValue(name, handler) Then Project.Invoke(handler(0), handler(1), e)
        End Sub

        ''' <summary>Runs "select X AS Y, ... from {T} where ..." against the project's tables; the result
        ''' replaces the table's columns (each typed as its source column) and rows.</summary>
        Public Sub Fill(sql As String, Optional replace As Boolean = True)
            Dim m = Regex.Match(sql, "^\s*select\s+(.+?)\s+from\s+\{(.+?)\}(?:\s+where\s+(.*?))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New ArgumentException("无法执行的SQL: " & sql)
            Dim source = DataTables(m.Groups(2).Value).Base
            Dim target = DataTable.Base
            Dim sourceColumns As New List(Of String)
            Grid.DataSource = Nothing
            View.RowFilter = ""
            View.Dispose()
            target.Clear()
            target.Columns.Clear()
            For Each item In m.Groups(1).Value.Split(","c)
                Dim parts = Regex.Split(item.Trim(), "\s+as\s+", RegexOptions.IgnoreCase)
                sourceColumns.Add(parts(0).Trim())
                target.Columns.Add(parts(parts.Length - 1).Trim(), source.Columns(parts(0).Trim()).DataType)
            Next
            For Each r In source.Select(m.Groups(3).Value)
                target.Rows.Add(sourceColumns.Select(Function(c) r(c)).ToArray())
            Next
            BindView()
        End Sub

        Private Sub BindView()
            View = New System.Data.DataView(DataTable.Base)
            Grid.DataSource = View
        End Sub

        Public Property Filter As String
            Get
                Return View.RowFilter
            End Get
            Set(value As String)
                View.RowFilter = value
            End Set
        End Property

        ''' <summary>The row under the grid's cursor (the first row until one is chosen), or Nothing.</summary>
        Public ReadOnly Property Current As Row
            Get
                Dim i = If(Grid.CurrentCell Is Nothing, 0, Grid.CurrentCell.RowIndex)
                Return If(i >= 0 AndAlso i < View.Count, New Row(View(i).Row), Nothing)
            End Get
        End Property

        Public ReadOnly Property Rows(index As Integer) As Row
            Get
                Return New Row(View(index).Row)
            End Get
        End Property

        ''' <summary>The shown columns, in their order.</summary>
        Public ReadOnly Property Cols As List(Of Col)
            Get
                Return Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) New Col(Me, c)).ToList()
            End Get
        End Property

        ''' <summary>Ends the grid's edits, so that the data table holds what was typed.</summary>
        Friend Sub CommitEdits()
            Grid.EndEdit()
            For Each row As System.Data.DataRowView In View
                row.EndEdit()
            Next
        End Sub

        Public Sub AddNew(Optional count As Integer = 1)
            For i = 1 To count
                DataTable.Base.Rows.Add(DataTable.Base.NewRow())
            Next
        End Sub

        ''' <summary>Shows just the columns named in "name|width|name|width...", in that order: Mono sorts
        ''' the columns by DisplayIndex after each change, ties at random, so each named one is put after all.</summary>
        Public Sub SetColVisibleWidth(spec As String)
            Dim p = spec.Split("|"c)
            For Each c As DataGridViewColumn In Grid.Columns
                c.Visible = False
            Next
            For i = 0 To p.Length - 2 Step 2
                Dim c = Grid.Columns(p(i).Trim())
                If c Is Nothing Then Continue For
                c.Visible = True
                c.Width = CInt(p(i + 1))
                c.DisplayIndex = Grid.Columns.Count
            Next
        End Sub

        Public Sub AutoSizeCols(Optional extra As Integer = 0)
            Grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub

        ''' <summary>
        ''' SuspendLayout only holds back layout, not painting, so the grid goes on repainting
        ''' between StopRedraw and ResumeRedraw instead of having its drawing stopped.
        ''' </summary>
        Public Sub StopRedraw()
            Grid.SuspendLayout()
        End Sub

        Public Sub ResumeRedraw()
            Grid.ResumeLayout()
            Grid.Invalidate()
        End Sub

        Private Sub OnCurrentCellChanged(sender As Object, e As EventArgs)
            Dim i = If(Grid.CurrentCell Is Nothing, -1, Grid.CurrentCell.RowIndex)
            If i = CurrentIndex Then Return
            CurrentIndex = i
            Raise("CurrentChanged", New TableEventArgs(Me))
        End Sub

        ''' <summary>The column's ComboList, set in PrepareEdit, is offered while its cell is edited.</summary>
        Private Sub OfferComboList(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
            Dim box = TryCast(e.Control, System.Windows.Forms.TextBox)
            If box Is Nothing Then Return
            Dim choices As New AutoCompleteStringCollection()
            choices.AddRange(If(TryCast(Grid.CurrentCell.OwningColumn.Tag, String), "").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries))
            box.AutoCompleteCustomSource = choices
            box.AutoCompleteSource = AutoCompleteSource.CustomSource
            box.AutoCompleteMode = If(choices.Count = 0, AutoCompleteMode.None, AutoCompleteMode.SuggestAppend)
        End Sub
    End Class

    ''' <summary>A grid whose generated columns keep their order, visibility, width, format and choices when
    ''' Mono rebuilds them as its window is made (after a form's AfterLoad).</summary>
    Public Class TableGrid
        Inherits DataGridView

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            Dim kept = Columns.Cast(Of DataGridViewColumn).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) New With {c.Name, c.Visible, c.Width, c.DefaultCellStyle, c.Tag}).ToList()
            MyBase.OnHandleCreated(e)
            For Each k In kept
                Dim c = Columns(k.Name)
                If c Is Nothing Then Continue For
                c.Visible = k.Visible
                c.Width = k.Width
                c.DefaultCellStyle = k.DefaultCellStyle
                c.Tag = k.Tag
                c.DisplayIndex = Columns.Count
            Next
        End Sub
    End Class

    Public Class Col
        Private ReadOnly Owner As Table
        Private ReadOnly Column As DataGridViewColumn

        Public Sub New(owner As Table, column As DataGridViewColumn)
            Me.Owner = owner
            Me.Column = column
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Column.Name
            End Get
        End Property

        Public Property Width As Integer
            Get
                Return Column.Width
            End Get
            Set(value As Integer)
                Column.Width = value
            End Set
        End Property

        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return DataCol.IsNumericType(Owner.DataTable.Base.Columns(Column.DataPropertyName).DataType)
            End Get
        End Property

        ''' <summary>The choices offered when one of the column's cells is edited.</summary>
        Public Property ComboList As String
            Get
                Return TryCast(Column.Tag, String)
            End Get
            Set(value As String)
                Column.Tag = value
            End Set
        End Property
    End Class

    Public Class TableEventArgs
        Inherits EventArgs
        Public ReadOnly Table As Table

        Public Sub New(table As Table)
            Me.Table = table
        End Sub
    End Class

    Public Class CellRangeChangeEventArgs
        Inherits TableEventArgs

        Public Sub New(table As Table)
            MyBase.New(table)
        End Sub
    End Class

    Public Class DrawCellEventArgs
        Inherits TableEventArgs

        Public Sub New(table As Table)
            MyBase.New(table)
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits TableEventArgs
        Public ReadOnly Col As Col

        Public Sub New(table As Table, col As Col)
            MyBase.New(table)
            Me.Col = col
        End Sub
    End Class

    Public Class DataColEventArgs
        Inherits TableEventArgs
        Public ReadOnly DataCol As DataCol
        Public ReadOnly DataRow As DataRow

        Public Sub New(table As Table, dataCol As DataCol, dataRow As DataRow)
            MyBase.New(table)
            Me.DataCol = dataCol
            Me.DataRow = dataRow
        End Sub
    End Class

    Public Class DataRowEventArgs
        Inherits TableEventArgs
        Public ReadOnly DataRow As DataRow

        Public Sub New(table As Table, dataRow As DataRow)
            MyBase.New(table)
            Me.DataRow = dataRow
        End Sub
    End Class

    Public Class FormEventArgs
        Inherits EventArgs
        Public ReadOnly Form As ProjectForm

        Public Sub New(form As ProjectForm)
            Me.Form = form
        End Sub
    End Class

    Public Class ControlEventArgs
        Inherits FormEventArgs
        Public ReadOnly Sender As Object

        Public Sub New(form As ProjectForm, sender As Object)
            MyBase.New(form)
            Me.Sender = sender
        End Sub
    End Class
End Namespace
