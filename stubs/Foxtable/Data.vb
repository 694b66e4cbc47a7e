' Stand-in of the Foxtable host (not the Foxtable product): data tables, rows and columns over System.Data.
Imports Newtonsoft.Json.Linq

Namespace Foxtable

    Public Class DataTable
        Public ReadOnly Base As System.Data.DataTable
        Friend Table As Table
        Private ReadOnly UserStyles As New Dictionary(Of String, Style)

        Public Sub New(base As System.Data.DataTable)
            Me.Base = base
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Base.TableName
            End Get
        End Property

        Public ReadOnly Property DataCols As DataCols
            Get
                Return New DataCols(Me)
            End Get
        End Property

        Public Function Find(expression As String, Optional sort As String = "", Optional index As Integer = 0) As DataRow
            Dim rows = Base.Select(expression, sort)
            Return If(index < rows.Length, New DataRow(rows(index)), Nothing)
        End Function

        Public Function [Select](expression As String, Optional sort As String = "") As List(Of DataRow)
            Return Base.Select(expression, sort).Select(Function(r) New DataRow(r)).ToList()
        End Function

        Public Function GetComboListString(column As String, Optional filter As String = "", Optional sort As String = "") As String
            Return String.Join("|", Base.Select(filter, sort).Select(Function(r) r(column).ToString()).Distinct())
        End Function

        ''' <summary>"Highlight" is the grid's selection colours.</summary>
        Public ReadOnly Property SysStyles(name As String) As Style
            Get
                Return New Style(Table.Grid, True)
            End Get
        End Property

        Public Sub AddUserStyle(name As String, backColor As Color, foreColor As Color)
            UserStyles(name) = New Style(Nothing, False) With {.BackColor = backColor, .ForeColor = foreColor}
        End Sub
    End Class

    Public Class Style
        Private ReadOnly Grid As DataGridView
        Private ReadOnly Cell As DataGridViewCellStyle
        Private ReadOnly Selection As Boolean

        Public Sub New(grid As DataGridView, selection As Boolean)
            Me.Grid = grid
            Cell = If(grid Is Nothing, New DataGridViewCellStyle(), grid.DefaultCellStyle)
            Me.Selection = selection
        End Sub

        Public Property BackColor As Color
            Get
                Return If(Selection, Cell.SelectionBackColor, Cell.BackColor)
            End Get
            Set(value As Color)
                If Selection Then Cell.SelectionBackColor = value Else Cell.BackColor = value
                Grid?.Invalidate()
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return If(Selection, Cell.SelectionForeColor, Cell.ForeColor)
            End Get
            Set(value As Color)
                If Selection Then Cell.SelectionForeColor = value Else Cell.ForeColor = value
                Grid?.Invalidate()
            End Set
        End Property
    End Class

    Public Class DataRow
        Public ReadOnly Base As System.Data.DataRow

        Public Sub New(base As System.Data.DataRow)
            Me.Base = base
        End Sub

        Default Public Property Item(name As String) As Object
            Get
                Return Read(Base(name))
            End Get
            Set(value As Object)
                Base(name) = Stored(value, Base.Table.Columns(name))
            End Set
        End Property

        Default Public Property Item(index As Integer) As Object
            Get
                Return Read(Base(index))
            End Get
            Set(value As Object)
                Base(index) = Stored(value, Base.Table.Columns(index))
            End Set
        End Property

        Private Shared Function Read(value As Object) As Object
            Return If(IsDBNull(value), Nothing, value)
        End Function

        ''' <summary>A Json.NET value stores its value; null, and empty text in a column of another type, store as empty.</summary>
        Private Shared Function Stored(value As Object, column As System.Data.DataColumn) As Object
            If TypeOf value Is JValue Then value = DirectCast(value, JValue).Value
            If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "" AndAlso column IsNot Nothing AndAlso column.DataType IsNot GetType(String)) Then Return DBNull.Value
            Return value
        End Function
    End Class

    ''' <summary>A row of a grid, as shown.</summary>
    Public Class Row
        Inherits DataRow

        Public Sub New(base As System.Data.DataRow)
            MyBase.New(base)
        End Sub
    End Class

    Public Class DataCols
        Implements IEnumerable(Of DataCol)

        Private ReadOnly Owner As DataTable

        Public Sub New(owner As DataTable)
            Me.Owner = owner
        End Sub

        Public Function Contains(name As String) As Boolean
            Return Owner.Base.Columns.Contains(name)
        End Function

        Default Public ReadOnly Property Item(name As String) As DataCol
            Get
                If Not Contains(name) Then Throw New KeyNotFoundException(Owner.Name & " 中没有列 " & name)
                Return New DataCol(Owner, Owner.Base.Columns(name))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of DataCol) Implements IEnumerable(Of DataCol).GetEnumerator
            Return Owner.Base.Columns.Cast(Of System.Data.DataColumn).Select(Function(c) New DataCol(Owner, c)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DataCol
        Private ReadOnly Owner As DataTable
        Private ReadOnly Column As System.Data.DataColumn

        Public Sub New(owner As DataTable, column As System.Data.DataColumn)
            Me.Owner = owner
            Me.Column = column
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Column.ColumnName
            End Get
        End Property

        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return IsNumericType(Column.DataType)
            End Get
        End Property

        ''' <summary>The display format of the column in the table's grid.</summary>
        Public Sub SetFormat(format As String)
            Dim gridColumn = Owner.Table.Grid.Columns(Column.ColumnName)
            If gridColumn IsNot Nothing Then gridColumn.DefaultCellStyle.Format = format
        End Sub

        Friend Shared Function IsNumericType(t As Type) As Boolean
            Return {GetType(Integer), GetType(Long), GetType(Short), GetType(Byte), GetType(Double), GetType(Single), GetType(Decimal)}.Contains(t)
        End Function
    End Class
End Namespace
