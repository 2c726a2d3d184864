' Stand-in for the Janus grid: a DataGridView bound to a table, with the members of the Janus grid
' that formMain uses: columns retrieved from the table, captions, alignments, formats, a sort key,
' the rows in the order shown and the rows the user selected.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Janus.Windows.GridEX
    Public Enum InheritableBoolean
        [Default]
        [True]
        [False]
    End Enum
    Public Enum ButtonAppearance
        Regular
    End Enum
    Public Enum SelectionMode
        SingleSelection
        MultipleSelection
    End Enum
    Public Enum TextAlignment
        Near
        Center
        Far
    End Enum
    Public Enum FormatMode
        UseIFormattable
    End Enum
    Public Enum SortOrder
        Ascending
        Descending
    End Enum

    Public Class GridEXEditorsControlStyle
        Public Property ButtonAppearance As ButtonAppearance
    End Class

    Public Class GridEX
        Inherits DataGridView
        Public ReadOnly Property EditorsControlStyle As GridEXEditorsControlStyle = New GridEXEditorsControlStyle()
        Public ReadOnly Property SelectedItems As GridEXSelectedItemCollection
        Public Property RootTable As GridEXTable
        ' Card view and the group-by box are not part of this stand-in.
        Public Property AllowCardSizing As Boolean
        Public Property GroupByBoxVisible As Boolean

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            RowHeadersVisible = False
            MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            SelectedItems = New GridEXSelectedItemCollection(Me)
        End Sub
        Public WriteOnly Property AllowColumnDrag As Boolean
            Set(ByVal Value As Boolean)
                AllowUserToOrderColumns = Value
            End Set
        End Property
        Public WriteOnly Property AllowEdit As InheritableBoolean
            Set(ByVal Value As InheritableBoolean)
                Me.ReadOnly = Value = InheritableBoolean.False
            End Set
        End Property
        ' The columns fill the grid, their widths taken as proportions.
        Public WriteOnly Property ColumnAutoResize As Boolean
            Set(ByVal Value As Boolean)
                AutoSizeColumnsMode = If(Value, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
            End Set
        End Property
        Public Shadows WriteOnly Property SelectionMode As SelectionMode
            Set(ByVal Value As SelectionMode)
                MultiSelect = Value = Global.Janus.Windows.GridEX.SelectionMode.MultipleSelection
            End Set
        End Property
        ' Builds RootTable from the columns of the bound table.
        Public Sub RetrieveStructure()
            RootTable = New GridEXTable(Me)
        End Sub
        ' The current row, Nothing when there is none.
        Public Function GetRow() As GridEXRow
            Return If(CurrentRow Is Nothing, Nothing, New GridEXRow(CurrentRow))
        End Function
        ' The rows in the order shown.
        Public Function GetRows() As GridEXRow()
            Return Rows.Cast(Of DataGridViewRow)().Select(Function(r) New GridEXRow(r)).ToArray()
        End Function
    End Class

    Public Class GridEXTable
        Public ReadOnly Property Columns As New GridEXColumnCollection()
        Public ReadOnly Property SortKeys As GridEXSortKeyCollection
        Friend Sub New(ByVal Grid As GridEX)
            For Each Column As DataGridViewColumn In Grid.Columns
                Columns.Add(New GridEXColumn(Column))
            Next
            SortKeys = New GridEXSortKeyCollection(Grid)
        End Sub
    End Class

    ' By index, or by key: the column's name in the table.
    Public Class GridEXColumnCollection
        Inherits KeyedCollection(Of String, GridEXColumn)
        Protected Overrides Function GetKeyForItem(ByVal Item As GridEXColumn) As String
            Return Item.Key
        End Function
    End Class

    Public Class GridEXColumn
        Friend ReadOnly Column As DataGridViewColumn
        Private Shared ReadOnly Alignments() As DataGridViewContentAlignment = {DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight}
        Public Property FormatMode As FormatMode
        Friend Sub New(ByVal Column As DataGridViewColumn)
            Me.Column = Column
        End Sub
        Public ReadOnly Property Key As String
            Get
                Return Column.DataPropertyName
            End Get
        End Property
        Public WriteOnly Property Caption As String
            Set(ByVal Value As String)
                Column.HeaderText = Value
            End Set
        End Property
        ' With ColumnAutoResize the width is the column's share of the grid.
        Public WriteOnly Property Width As Integer
            Set(ByVal Value As Integer)
                If Column.InheritedAutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
                    Column.FillWeight = Value
                    Column.DataGridView.PerformLayout()
                Else
                    Column.Width = Value
                End If
            End Set
        End Property
        Public WriteOnly Property TextAlignment As TextAlignment
            Set(ByVal Value As TextAlignment)
                Column.DefaultCellStyle.Alignment = Alignments(Value)
            End Set
        End Property
        Public WriteOnly Property HeaderAlignment As TextAlignment
            Set(ByVal Value As TextAlignment)
                Column.HeaderCell.Style.Alignment = Alignments(Value)
            End Set
        End Property
        ' Formats the value through IFormattable, so 0.25 with "##0.00 %" shows as 25.00 %.
        Public WriteOnly Property FormatString As String
            Set(ByVal Value As String)
                Column.DefaultCellStyle.Format = Value
            End Set
        End Property
    End Class

    Public Class GridEXSortKey
        Public ReadOnly Property Column As GridEXColumn
        Public ReadOnly Property SortOrder As SortOrder
        Public Sub New(ByVal Column As GridEXColumn, ByVal SortOrder As SortOrder)
            Me.Column = Column
            Me.SortOrder = SortOrder
        End Sub
    End Class

    ' Adding a key orders the rows shown by it.
    Public Class GridEXSortKeyCollection
        Inherits Collection(Of GridEXSortKey)
        Private ReadOnly Grid As GridEX
        Friend Sub New(ByVal Grid As GridEX)
            Me.Grid = Grid
        End Sub
        Protected Overrides Sub InsertItem(ByVal Index As Integer, ByVal Item As GridEXSortKey)
            MyBase.InsertItem(Index, Item)
            ' Each key added re-sorts the grid at once by its own column alone, because
            ' DataGridView.Sort takes a single column. With several keys, only the last one added
            ' orders the rows. In the Janus grid, later keys break ties left by earlier ones.
            ' Removing or clearing keys here leaves the current order as it is.
            Grid.Sort(Item.Column.Column, If(Item.SortOrder = SortOrder.Descending, ListSortDirection.Descending, ListSortDirection.Ascending))
        End Sub
    End Class

    Public Class GridEXRow
        Private ReadOnly Row As DataGridViewRow
        Friend Sub New(ByVal Row As DataGridViewRow)
            Me.Row = Row
        End Sub
        ' The row's place in the order shown.
        Public ReadOnly Property Position As Integer
            Get
                Return Row.Index
            End Get
        End Property
        Public ReadOnly Property Cells(ByVal Index As Integer) As GridEXCell
            Get
                Return New GridEXCell(Row.Cells(Index))
            End Get
        End Property
        Public ReadOnly Property Cells(ByVal Key As String) As GridEXCell
            Get
                Return New GridEXCell(Row.Cells.Cast(Of DataGridViewCell)().First(Function(c) c.OwningColumn.DataPropertyName = Key))
            End Get
        End Property
    End Class

    Public Class GridEXCell
        Private ReadOnly Cell As DataGridViewCell
        Friend Sub New(ByVal Cell As DataGridViewCell)
            Me.Cell = Cell
        End Sub
        ' The text shown, "" for an empty value.
        Public ReadOnly Property Text As String
            Get
                Return Convert.ToString(Cell.FormattedValue)
            End Get
        End Property
    End Class

    ' The rows the user selected, in the order shown.
    Public Class GridEXSelectedItemCollection
        Implements IEnumerable(Of GridEXSelectedItem)
        Private ReadOnly Grid As GridEX
        Friend Sub New(ByVal Grid As GridEX)
            Me.Grid = Grid
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Grid.SelectedRows.Count
            End Get
        End Property
        Public Sub Clear()
            Grid.ClearSelection()
        End Sub
        Public Sub Add(ByVal Position As Integer)
            Grid.Rows(Position).Selected = True
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of GridEXSelectedItem) Implements IEnumerable(Of GridEXSelectedItem).GetEnumerator
            Return Grid.SelectedRows.Cast(Of DataGridViewRow)().OrderBy(Function(r) r.Index).Select(Function(r) New GridEXSelectedItem(New GridEXRow(r))).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class GridEXSelectedItem
        Private ReadOnly Row As GridEXRow
        Friend Sub New(ByVal Row As GridEXRow)
            Me.Row = Row
        End Sub
        Public Function GetRow() As GridEXRow
            Return Row
        End Function
    End Class
End Namespace
