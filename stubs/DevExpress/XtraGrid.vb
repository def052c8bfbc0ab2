' Stand-in for DevExpress.XtraGrid (the DevExpress WinForms suite can't be had here): a grid control that
' shows its DataSource's rows through a view whose columns are made from the DataSource, with column
' formats and footer summaries, on a plain WinForms DataGridView.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace XtraGrid

    Public Class GridControl
        Inherits UserControl
        Implements ISupportInitialize

        Friend ReadOnly Table As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersWidth = 24,
            .BackgroundColor = SystemColors.Window, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        Friend ReadOnly Footer As New Panel With {.Dock = DockStyle.Bottom, .Height = 22, .Visible = False}
        Private _dataSource As Object
        Private _mainView As BaseView

        Public Sub New()
            Controls.Add(Table)
            Controls.Add(Footer)
            AddHandler Footer.Paint, AddressOf PaintFooter
            AddHandler Table.Scroll, Sub() Footer.Invalidate()
            AddHandler Table.ColumnWidthChanged, Sub() Footer.Invalidate()
            AddHandler Table.CellValueChanged, Sub() Footer.Invalidate()
            AddHandler Table.CellBeginEdit, AddressOf CheckFocus
        End Sub

        ''' <summary>A column whose OptionsColumn.AllowFocus is False takes no editing.</summary>
        Private Sub CheckFocus(sender As Object, e As DataGridViewCellCancelEventArgs)
            Dim view = TryCast(_mainView, ColumnView)
            If view Is Nothing Then Return
            Dim col = view.Columns.FirstOrDefault(Function(c) c.Bound Is Table.Columns(e.ColumnIndex))
            ' Only the start of an edit is cancelled here; the cells can still be selected with
            ' the mouse or keyboard, unlike DevExpress, where a column with AllowFocus False
            ' cannot take the focus.
            If col IsNot Nothing AndAlso Not col.OptionsColumn.AllowFocus Then e.Cancel = True
        End Sub

        Public ReadOnly Property ViewCollection As New ViewCollection

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                _mainView = value
                If value IsNot Nothing Then
                    value.GridControl = Me
                    If Not ViewCollection.Contains(value) Then ViewCollection.Add(value)
                End If
            End Set
        End Property

        ''' <summary>The view the grid shows.</summary>
        Public ReadOnly Property DefaultView As BaseView
            Get
                Return _mainView
            End Get
        End Property

        ''' <summary>A DataTable, DataView or other list. The main view (a GridView when none was given) makes its
        ''' columns from it unless the caller made them.</summary>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                If _mainView Is Nothing Then MainView = New GridView()
                Dim view = TryCast(_mainView, ColumnView)
                If view IsNot Nothing Then view.OnDataSourceChanged()
                Table.DataSource = value
                Footer.Invalidate()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>The values of one field over the rows shown.</summary>
        Friend Function FieldValues(fieldName As String) As IEnumerable(Of Object)
            Dim list = ListBindingHelper.GetList(_dataSource)
            Dim values As New List(Of Object)
            Dim items = TryCast(list, IList)
            If items Is Nothing Then Return values
            Dim prop = ListBindingHelper.GetListItemProperties(_dataSource).Find(fieldName, True)
            If prop Is Nothing Then Return values
            For Each item In items
                values.Add(prop.GetValue(item))
            Next
            Return values
        End Function

        ''' <summary>Writes each column's summaries under the column.</summary>
        Private Sub PaintFooter(sender As Object, e As PaintEventArgs)
            Dim view = TryCast(_mainView, ColumnView)
            If view Is Nothing Then Return
            For Each col In view.Columns
                If col.Summary.Count = 0 OrElse col.Bound Is Nothing Then Continue For
                Dim cell = Table.GetColumnDisplayRectangle(col.Bound.Index, False)
                If cell.Width = 0 Then Continue For
                Dim text = String.Join("  ", col.Summary.Select(Function(s) s.GetDisplayText()))
                TextRenderer.DrawText(e.Graphics, text, Font, New Rectangle(cell.X, 0, cell.Width, Footer.Height), ForeColor,
                                      TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            Next
        End Sub
    End Class

    Public Class ViewCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseView)

        Public Sub AddRange(views As BaseView())
            For Each v In views
                If Not Contains(v) Then Add(v)
            Next
        End Sub
    End Class

    ''' <summary>One summary of a column's values (sum, count, ...), written with its format.</summary>
    Public Class GridColumnSummaryItem
        Friend Column As GridColumn

        Public Property SummaryType As SummaryItemType
        Public Property FieldName As String
        Public Property DisplayFormat As String

        Public ReadOnly Property SummaryValue As Object
            Get
                Dim grid = Column.View?.GridControl
                If grid Is Nothing Then Return Nothing
                Dim values = grid.FieldValues(If(String.IsNullOrEmpty(FieldName), Column.FieldName, FieldName)) _
                    .Where(Function(v) v IsNot Nothing AndAlso Not TypeOf v Is DBNull).ToList()
                Select Case SummaryType
                    Case SummaryItemType.Count : Return values.Count
                    Case SummaryItemType.Sum : Return values.Sum(Function(v) Convert.ToDecimal(v))
                    Case SummaryItemType.Average : Return If(values.Count = 0, CObj(Nothing), values.Average(Function(v) Convert.ToDecimal(v)))
                    Case SummaryItemType.Min : Return If(values.Count = 0, Nothing, values.Min(Function(v) CType(v, IComparable)))
                    Case SummaryItemType.Max : Return If(values.Count = 0, Nothing, values.Max(Function(v) CType(v, IComparable)))
                    Case Else : Return Nothing
                End Select
            End Get
        End Property

        Public Function GetDisplayText() As String
            Dim value = SummaryValue
            If value Is Nothing Then Return String.Empty
            Return If(String.IsNullOrEmpty(DisplayFormat), value.ToString(), String.Format(DisplayFormat, value))
        End Function
    End Class

    Public Class GridColumnSummaryItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumnSummaryItem)

        Private ReadOnly _column As GridColumn

        Friend Sub New(column As GridColumn)
            _column = column
        End Sub

        Public Overloads Function Add(summaryType As SummaryItemType, fieldName As String, displayFormat As String) As GridColumnSummaryItem
            Dim item As New GridColumnSummaryItem With {.SummaryType = summaryType, .FieldName = fieldName, .DisplayFormat = displayFormat}
            Add(item)
            Return item
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumnSummaryItem)
            item.Column = _column
            MyBase.InsertItem(index, item)
            _column.View?.GridControl?.Footer.Invalidate()
        End Sub
    End Class

End Namespace

Namespace XtraGrid.Views.Base

    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private _gridControl As GridControl

        Public Property Name As String = String.Empty

        Public Property GridControl As GridControl
            Get
                Return _gridControl
            End Get
            Set(value As GridControl)
                _gridControl = value
                OnGridControlChanged()
            End Set
        End Property

        Protected Overridable Sub OnGridControlChanged()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ColumnViewOptionsBehavior
        ''' <summary>Make the columns from the DataSource when it is set and the view has none of its own.</summary>
        Public Property AutoPopulateColumns As Boolean = True
    End Class

    ''' <summary>A view of columns, each bound to one field of the DataSource.</summary>
    Public MustInherit Class ColumnView
        Inherits BaseView

        Public Sub New()
            Columns = New GridColumnCollection(Me)
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection
        Public ReadOnly Property OptionsBehavior As New ColumnViewOptionsBehavior

        Protected Overrides Sub OnGridControlChanged()
            For Each c In Columns
                c.Bind()
            Next
        End Sub

        ''' <summary>Columns the view made itself give way to the new DataSource's fields.</summary>
        Friend Sub OnDataSourceChanged()
            If Columns.Count > 0 AndAlso Columns.Any(Function(c) Not c.AutoMade) Then Return
            Columns.Clear()
            If Not OptionsBehavior.AutoPopulateColumns OrElse GridControl?.DataSource Is Nothing Then Return
            For Each prop As PropertyDescriptor In ListBindingHelper.GetListItemProperties(GridControl.DataSource)
                Columns.Add(New GridColumn With {.FieldName = prop.Name, .Caption = prop.DisplayName, .AutoMade = True})
            Next
        End Sub
    End Class

End Namespace

Namespace XtraGrid.Views.Grid

    Public Class GridOptionsView
        Private ReadOnly _view As GridView
        Private _showFooter As Boolean
        Private _columnAutoWidth As Boolean = True

        Friend Sub New(view As GridView)
            _view = view
        End Sub

        ''' <summary>Shows the row of column summaries under the rows.</summary>
        Public Property ShowFooter As Boolean
            Get
                Return _showFooter
            End Get
            Set(value As Boolean)
                _showFooter = value
                _view.ApplyOptions()
            End Set
        End Property

        ''' <summary>True stretches the columns over the grid's width; False keeps each column's own width.</summary>
        Public Property ColumnAutoWidth As Boolean
            Get
                Return _columnAutoWidth
            End Get
            Set(value As Boolean)
                _columnAutoWidth = value
                _view.ApplyOptions()
            End Set
        End Property
    End Class

    Public Class GridView
        Inherits ColumnView

        Public Sub New()
            OptionsView = New GridOptionsView(Me)
        End Sub

        Public ReadOnly Property OptionsView As GridOptionsView

        Protected Overrides Sub OnGridControlChanged()
            MyBase.OnGridControlChanged()
            ApplyOptions()
        End Sub

        Friend Sub ApplyOptions()
            Dim grid = GridControl
            If grid Is Nothing Then Return
            grid.Footer.Visible = OptionsView.ShowFooter
            grid.Table.AutoSizeColumnsMode = If(OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
        End Sub
    End Class

End Namespace

Namespace XtraGrid.Columns

    Public Class OptionsColumn
        ''' <summary>False keeps the column's cells from being edited or chosen with the keyboard.</summary>
        Public Property AllowFocus As Boolean = True
    End Class

    ''' <summary>A column of a view, shown as a DataGridView column bound to FieldName.</summary>
    Public Class GridColumn
        Private _caption As String = String.Empty
        Private _width As Integer = 75

        Friend View As ColumnView
        Friend Bound As DataGridViewColumn
        Friend AutoMade As Boolean

        Public Sub New()
            Summary = New GridColumnSummaryItemCollection(Me)
            AddHandler DisplayFormat.Changed, Sub() ApplyFormat()
        End Sub

        Public Property FieldName As String = String.Empty
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Public ReadOnly Property Summary As GridColumnSummaryItemCollection
        Public ReadOnly Property DisplayFormat As New FormatInfo

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                If Bound IsNot Nothing Then Bound.HeaderText = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return If(Bound Is Nothing, _width, Bound.Width)
            End Get
            Set(value As Integer)
                _width = value
                If Bound IsNot Nothing Then
                    Bound.MinimumWidth = Math.Max(2, Math.Min(value, Bound.MinimumWidth))
                    Bound.Width = value
                    Bound.FillWeight = value
                End If
            End Set
        End Property

        ''' <summary>Sets the width that shows the header and every value whole, measured with the grid's font.</summary>
        Public Sub BestFit()
            If Bound Is Nothing Then Return
            Dim grid = Bound.DataGridView
            Dim texts = grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(Bound.Index).FormattedValue))
            ' 10 px more leave room for the cell's border and margins.
            Width = texts.Concat({Bound.HeaderText}).Max(Function(t) TextRenderer.MeasureText(t, grid.Font).Width) + 10
        End Sub

        ''' <summary>Makes the DataGridView column when the view has a grid.</summary>
        Friend Sub Bind()
            Dim grid = View?.GridControl
            If grid Is Nothing OrElse Bound IsNot Nothing Then Return
            Bound = New DataGridViewTextBoxColumn With {.DataPropertyName = FieldName, .HeaderText = _caption, .Name = FieldName,
                .Width = _width, .FillWeight = _width, .SortMode = DataGridViewColumnSortMode.Automatic}
            grid.Table.Columns.Add(Bound)
            ApplyFormat()
        End Sub

        Friend Sub Unbind()
            If Bound IsNot Nothing AndAlso Bound.DataGridView IsNot Nothing Then Bound.DataGridView.Columns.Remove(Bound)
            Bound = Nothing
        End Sub

        Private Sub ApplyFormat()
            If Bound Is Nothing Then Return
            Bound.DefaultCellStyle.Format = If(DisplayFormat.FormatType = FormatType.None, String.Empty, DisplayFormat.FormatString)
            If DisplayFormat.FormatType = FormatType.Numeric Then Bound.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End Sub

    End Class

    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)

        Private ReadOnly _view As ColumnView

        Friend Sub New(view As ColumnView)
            _view = view
        End Sub

        ''' <summary>The column bound to a field, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            item.View = _view
            MyBase.InsertItem(index, item)
            item.Bind()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me.Items(index).Unbind()
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each c In Me.Items
                c.Unbind()
            Next
            MyBase.ClearItems()
        End Sub
    End Class

End Namespace
