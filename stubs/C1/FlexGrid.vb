' Replaces the ComponentOne FlexGrid control (namespace C1.Win.C1FlexGrid) with a small grid on the
' WinForms DataGridView. The grid keeps its own model: row 0 is the fixed header row (reading it
' gives the captions) and the fixed columns come first (they show as the DataGridView's row
' headers). Cells are read from the model, so grid(row, col) works before the form is shown; the
' DataGridView runs in virtual mode and only paints the model.
Imports System.ComponentModel

Namespace C1.Win.C1FlexGrid

    <Flags>
    Public Enum SortFlags
        None = 0
        Ascending = 1
        Descending = 2
    End Enum

    Public Enum AllowSortingEnum
        None
        SingleColumn
    End Enum

    Public Enum AllowDraggingEnum
        None
        Rows
    End Enum

    Public Enum AllowResizingEnum
        Both
    End Enum

    Public Enum AutoSearchEnum
        FromTop
    End Enum

    Public Enum ScrollFlags
        DelayedScroll
    End Enum

    Public Enum SelectionModeEnum
        ListBox
    End Enum

    <Flags>
    Public Enum ClearFlags
        UserData = 4
    End Enum

    Public Enum ColumnPickerSearchMode
        None
    End Enum

    Public Enum VisualStyle
        Office2007Blue
    End Enum

    ''' <summary>A block of cells; TopRow/BottomRow are the selected rows.</summary>
    Public Structure CellRange
        Public ReadOnly Property TopRow As Integer
        Public ReadOnly Property BottomRow As Integer

        Friend Sub New(topRow As Integer, bottomRow As Integer)
            Me.TopRow = topRow
            Me.BottomRow = bottomRow
        End Sub
    End Structure

    ''' <summary>Settings of the column picker (kept; the stand-in has no picker).</summary>
    Public Class ColumnPickerInfo
        Public Property SearchMode As ColumnPickerSearchMode
        Public Property ShowColumnMenuItem As Boolean
        Public Property ShowToolButton As Boolean
    End Class

    Public Class SortColEventArgs
        Inherits EventArgs

        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Order As SortFlags

        Friend Sub New(col As Integer, order As SortFlags)
            Me.Col = col
            Me.Order = order
        End Sub
    End Class

    Public Class RangeEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>The cell an event is about.</summary>
    Public Class RowColEventArgs
        Inherits EventArgs

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer

        Friend Sub New(row As Integer, col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    Public Class GetErrorInfoEventArgs
        Inherits RowColEventArgs

        Public Property ErrorText As String

        Friend Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    ''' <summary>One grid column. In a bound grid each scrollable column reads one DataTable column.</summary>
    Public Class Column
        Private ReadOnly m_grid As C1FlexGrid
        Friend m_index As Integer
        Friend m_sort As SortFlags
        Friend Field As DataColumn
        Private m_caption As String = ""
        Private m_name As String = ""
        Private m_visible As Boolean = True
        Private m_dataType As Type = GetType(Object)
        Private m_width As Integer = 75
        Private m_allowEditing As Boolean = True
        Private m_allowSorting As Boolean = True

        Friend Sub New(grid As C1FlexGrid)
            m_grid = grid
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return m_index
            End Get
        End Property

        Public ReadOnly Property Sort As SortFlags
            Get
                Return m_sort
            End Get
        End Property

        Public Property Caption As String
            Get
                Return m_caption
            End Get
            Set(value As String)
                m_caption = value
                m_grid.ShowColumn(Me)
            End Set
        End Property

        Public Property Name As String
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = value
                m_grid.ShowColumn(Me)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_visible
            End Get
            Set(value As Boolean)
                m_visible = value
                m_grid.ShowColumn(Me)
            End Set
        End Property

        Public Property DataType As Type
            Get
                Return m_dataType
            End Get
            Set(value As Type)
                m_dataType = value
                m_grid.ShowColumn(Me)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_width
            End Get
            Set(value As Integer)
                m_width = value
                m_grid.ShowColumn(Me)
            End Set
        End Property

        ''' <summary>Takes caption, name and type from the bound DataTable column.</summary>
        Friend Sub TakeField()
            m_caption = Field.Caption
            m_name = Field.ColumnName
            m_dataType = Field.DataType
        End Sub

        Friend Sub SetWidthFromView(value As Integer)
            m_width = value
        End Sub

        Public Property AllowEditing As Boolean
            Get
                Return m_allowEditing
            End Get
            Set(value As Boolean)
                m_allowEditing = value
                m_grid.ShowColumn(Me)
            End Set
        End Property

        Public Property AllowSorting As Boolean
            Get
                Return m_allowSorting
            End Get
            Set(value As Boolean)
                m_allowSorting = value
            End Set
        End Property
    End Class

    ''' <summary>The grid's columns; the first Fixed ones are the fixed columns.</summary>
    Public Class ColumnCollection
        Private ReadOnly m_grid As C1FlexGrid
        Friend ReadOnly List As New List(Of Column)
        Friend Fixed As Integer = 1

        Friend Sub New(grid As C1FlexGrid)
            m_grid = grid
        End Sub

        Public Property Count As Integer
            Get
                Return List.Count
            End Get
            Set(value As Integer)
                m_grid.SetColumnCount(value)
            End Set
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return List(index)
            End Get
        End Property
    End Class

    ''' <summary>One grid row: a DataTable row when bound, else its own values.</summary>
    Public Class Row
        Private ReadOnly m_grid As C1FlexGrid
        Friend m_index As Integer
        Friend m_selected As Boolean
        Friend DataRow As DataRow
        Friend ReadOnly Values As New List(Of Object)

        Friend Sub New(grid As C1FlexGrid)
            m_grid = grid
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return m_index
            End Get
        End Property

        Default Public Property Item(col As Integer) As Object
            Get
                Return m_grid(m_index, col)
            End Get
            Set(value As Object)
                m_grid(m_index, col) = value
            End Set
        End Property

        Public Property Selected As Boolean
            Get
                Return m_selected
            End Get
            Set(value As Boolean)
                m_selected = value
                m_grid.ShowRowSelection(Me)
            End Set
        End Property
    End Class

    ''' <summary>The grid's rows (row 0 is the header), or a snapshot such as Rows.Selected.</summary>
    Public Class RowCollection
        Implements IEnumerable(Of Row)

        Private ReadOnly m_grid As C1FlexGrid
        Friend List As List(Of Row)
        Private m_fixed As Integer = 1
        Private m_defaultSize As Integer = 17

        Friend Sub New(grid As C1FlexGrid, rows As List(Of Row))
            m_grid = grid
            List = rows
        End Sub

        Public Property Count As Integer
            Get
                Return List.Count
            End Get
            Set(value As Integer)
                m_grid.SetRowCount(value)
            End Set
        End Property

        Public Property Fixed As Integer
            Get
                Return m_fixed
            End Get
            Set(value As Integer)
                m_fixed = value
                If List.Count < value Then m_grid.SetRowCount(value)
            End Set
        End Property

        Public Property DefaultSize As Integer
            Get
                Return m_defaultSize
            End Get
            Set(value As Integer)
                m_defaultSize = value
                m_grid.ApplyRowHeight()
            End Set
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return List(index)
            End Get
        End Property

        ''' <summary>The rows whose Selected flag is set.</summary>
        Public ReadOnly Property Selected As RowCollection
            Get
                Return New RowCollection(m_grid, List.Where(Function(r) r.m_selected).ToList())
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Return List.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' The grid. Unbound it holds its own cells; with a DataTable as DataSource it keeps the fixed
    ''' columns and adds one column per DataTable column (so DataTable column k is grid column
    ''' k + Cols.Fixed) and one row per DataTable row after the header row.
    ''' </summary>
    Public Class C1FlexGrid
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly m_view As New DataGridView()
        Private ReadOnly m_cols As ColumnCollection
        Private ReadOnly m_rows As RowCollection
        Private ReadOnly m_columnPickerInfo As New ColumnPickerInfo()
        Private m_dataSource As Object
        Private m_table As DataTable
        Private m_row As Integer = -1
        Private m_rowSel As Integer = -1
        Private m_col As Integer = -1
        Private m_sortColumn As Column
        Private m_allowEditing As Boolean = True
        Private m_showErrors As Boolean
        Private m_updatingView As Boolean
        Private m_redraw As Boolean = True
        Private ReadOnly m_errorTip As New ToolTip()
        Private m_selectionMode As SelectionModeEnum = SelectionModeEnum.ListBox

        Public Event BeforeSort As EventHandler(Of SortColEventArgs)
        Public Event AfterSort As EventHandler(Of SortColEventArgs)
        Public Event AfterSelChange As EventHandler(Of RangeEventArgs)
        Public Event GetCellErrorInfo As EventHandler(Of GetErrorInfoEventArgs)
        Public Event AfterEdit As EventHandler(Of RowColEventArgs)

        Public Sub New()
            m_cols = New ColumnCollection(Me)
            m_rows = New RowCollection(Me, New List(Of Row))
            With m_view
                .Dock = DockStyle.Fill
                .VirtualMode = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .MultiSelect = True
                .RowHeadersWidth = 20
                .ShowCellErrors = False
                .ShowCellToolTips = False
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            End With
            AddHandler m_view.CellValueNeeded, AddressOf View_CellValueNeeded
            AddHandler m_view.CellValuePushed, AddressOf View_CellValuePushed
            AddHandler m_view.CellContentClick, AddressOf View_CellContentClick
            AddHandler m_view.CellPainting, AddressOf View_CellPainting
            AddHandler m_view.CellMouseEnter, AddressOf View_CellMouseEnter
            AddHandler m_view.SelectionChanged, AddressOf View_SelectionChanged
            AddHandler m_view.ColumnHeaderMouseClick, AddressOf View_ColumnHeaderMouseClick
            AddHandler m_view.ColumnWidthChanged, AddressOf View_ColumnWidthChanged
            AddHandler m_view.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler m_view.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler m_view.Click, Sub(s, e) OnClick(e)
            AddHandler m_view.DoubleClick, Sub(s, e) OnDoubleClick(e)
            Controls.Add(m_view)
            SetColumnCount(1)
            SetRowCount(1)
            ApplyRowHeight()
        End Sub

#Region "Cells"
        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                Dim r As Row = m_rows.List(row)
                Dim c As Column = m_cols.List(col)
                ' Only fixed row 0 gives a value here, the column caption, and every other fixed
                ' row reads Nothing; the ComponentOne grid keeps whatever text is placed in any
                ' fixed cell.
                If row < m_rows.Fixed Then Return If(row = 0, c.Caption, Nothing)
                If r.DataRow IsNot Nothing Then
                    If c.Field Is Nothing OrElse r.DataRow.RowState = DataRowState.Deleted OrElse r.DataRow.RowState = DataRowState.Detached Then Return Nothing
                    Dim value As Object = r.DataRow(c.Field)
                    Return If(TypeOf value Is DBNull, Nothing, value)
                End If
                Return If(col < r.Values.Count, r.Values(col), Nothing)
            End Get
            Set(value As Object)
                Dim r As Row = m_rows.List(row)
                Dim c As Column = m_cols.List(col)
                ' A value written to a fixed row other than 0 is dropped, so it reads back as
                ' Nothing; the ComponentOne grid stores values in every fixed cell.
                If row < m_rows.Fixed Then
                    If row = 0 Then c.Caption = If(value Is Nothing, "", value.ToString())
                    Return
                End If
                If r.DataRow IsNot Nothing Then
                    If c.Field IsNot Nothing Then r.DataRow(c.Field) = If(value, DBNull.Value)
                Else
                    While r.Values.Count <= col
                        r.Values.Add(Nothing)
                    End While
                    r.Values(col) = value
                End If
                m_view.Invalidate()
            End Set
        End Property

        Public ReadOnly Property Rows As RowCollection
            Get
                Return m_rows
            End Get
        End Property

        Public ReadOnly Property Cols As ColumnCollection
            Get
                Return m_cols
            End Get
        End Property

        ''' <summary>A DataTable (or DataView) to show, or Nothing to make the grid unbound.</summary>
        Public Property DataSource As Object
            Get
                Return m_dataSource
            End Get
            Set(value As Object)
                ' The table the grid already shows keeps its columns: only the rows follow the table.
                Dim sameTable As Boolean = value IsNot Nothing AndAlso value Is m_dataSource
                m_dataSource = value
                ' A DataView counts only for its Table, so its sort and row filter are ignored and
                ' the rows follow the table order; the ComponentOne grid bound to a DataView shows
                ' the rows as the view orders and filters them.
                If TypeOf value Is DataView Then
                    m_table = DirectCast(value, DataView).Table
                Else
                    m_table = TryCast(value, DataTable)
                End If
                ClearSort()
                Dim fixedCols As List(Of Column) = m_cols.List.Take(m_cols.Fixed).ToList()
                If m_table IsNot Nothing AndAlso Not sameTable Then
                    m_cols.List.Clear()
                    m_cols.List.AddRange(fixedCols)
                    For Each dc As DataColumn In m_table.Columns
                        Dim c As New Column(Me)
                        c.Field = dc
                        m_cols.List.Add(c)
                    Next
                    NumberColumns()
                    For Each c As Column In m_cols.List
                        If c.Field IsNot Nothing Then c.TakeField()
                    Next
                ElseIf m_table Is Nothing Then
                    For Each c As Column In m_cols.List
                        c.Field = Nothing
                    Next
                End If
                m_rows.List = m_rows.List.Take(m_rows.Fixed).ToList()
                LoadTableRows()
                m_row = If(m_rows.Count > m_rows.Fixed, m_rows.Fixed, -1)
                m_rowSel = m_row
                m_col = m_cols.Fixed
                ShowColumns()
            End Set
        End Property

        ''' <summary>Brings the data rows in line with the DataTable's order, keeping the Row objects of rows still there.</summary>
        Private Sub LoadTableRows()
            If m_table Is Nothing Then
                NumberRows()
                Return
            End If
            Dim known As New Dictionary(Of DataRow, Row)
            For Each r As Row In m_rows.List.Skip(m_rows.Fixed)
                If r.DataRow IsNot Nothing Then known(r.DataRow) = r
            Next
            Dim list As List(Of Row) = m_rows.List.Take(m_rows.Fixed).ToList()
            For Each dr As DataRow In m_table.Rows
                If dr.RowState = DataRowState.Deleted Then Continue For
                Dim r As Row = Nothing
                If Not known.TryGetValue(dr, r) Then
                    r = New Row(Me)
                    r.DataRow = dr
                End If
                list.Add(r)
            Next
            m_rows.List = list
            NumberRows()
        End Sub

        ''' <summary>Column info as saved by the designer; the leading "count,fixed," sets the column counts.</summary>
        Public WriteOnly Property ColumnInfo As String
            Set(value As String)
                ' Only the two leading numbers are used; the per-column settings that follow in
                ' the designer string, such as widths and captions, are ignored, and the property
                ' cannot be read, whereas the ComponentOne grid applies the whole string and can
                ' also return it.
                If String.IsNullOrEmpty(value) Then Return
                Dim parts As String() = value.Split(","c)
                Dim count, fixedCount As Integer
                If parts.Length > 2 AndAlso Integer.TryParse(parts(0), count) AndAlso Integer.TryParse(parts(1), fixedCount) Then
                    m_cols.Fixed = fixedCount
                    SetColumnCount(count)
                    ShowColumns()
                End If
            End Set
        End Property

        Friend Sub SetColumnCount(count As Integer)
            While m_cols.List.Count > count
                m_cols.List.RemoveAt(m_cols.List.Count - 1)
            End While
            While m_cols.List.Count < count
                m_cols.List.Add(New Column(Me))
            End While
            NumberColumns()
            ShowColumns()
        End Sub

        Friend Sub SetRowCount(count As Integer)
            count = Math.Max(count, m_rows.Fixed)
            While m_rows.List.Count > count
                m_rows.List.RemoveAt(m_rows.List.Count - 1)
            End While
            While m_rows.List.Count < count
                m_rows.List.Add(New Row(Me))
            End While
            NumberRows()
            If m_row >= count Then m_row = If(count > m_rows.Fixed, count - 1, -1)
            If m_rowSel >= count Then m_rowSel = m_row
            ShowRows()
        End Sub

        Private Sub NumberColumns()
            For i As Integer = 0 To m_cols.List.Count - 1
                m_cols.List(i).m_index = i
            Next
        End Sub

        Private Sub NumberRows()
            For i As Integer = 0 To m_rows.List.Count - 1
                m_rows.List(i).m_index = i
            Next
        End Sub

        ''' <summary>Adds an unbound row; tabs in the text separate the cells, from column 0.</summary>
        Public Function AddItem(item As String) As Row
            Dim r As New Row(Me)
            r.Values.AddRange(item.Split(ControlChars.Tab))
            m_rows.List.Add(r)
            NumberRows()
            ShowRows()
            Return r
        End Function

        ''' <summary>Clears the per-row user data; the stand-in keeps none, so nothing is left to clear.</summary>
        Public Sub Clear(flags As ClearFlags)
        End Sub

        ''' <summary>The first row at or after rowStart whose text in col matches, or -1.</summary>
        Public Function FindRow(text As String, rowStart As Integer, col As Integer, caseSensitive As Boolean, fullMatch As Boolean, wrap As Boolean) As Integer
            Dim comparison As StringComparison = If(caseSensitive, StringComparison.CurrentCulture, StringComparison.CurrentCultureIgnoreCase)
            Dim first As Integer = Math.Max(rowStart, m_rows.Fixed)
            Dim order As IEnumerable(Of Integer) = Enumerable.Range(first, Math.Max(0, m_rows.Count - first))
            If wrap Then order = order.Concat(Enumerable.Range(m_rows.Fixed, Math.Max(0, first - m_rows.Fixed)))
            For Each r As Integer In order
                Dim value As Object = Item(r, col)
                If value Is Nothing Then Continue For
                Dim cell As String = value.ToString()
                If If(fullMatch, String.Equals(cell, text, comparison), cell.IndexOf(text, comparison) >= 0) Then Return r
            Next
            Return -1
        End Function
#End Region

#Region "Sorting"
        Public Sub Sort(order As SortFlags, col As Integer)
            Sort(order, col, col)
        End Sub

        ''' <summary>Sorts the data rows on columns col1 to col2, the first being the main key.</summary>
        Public Sub Sort(order As SortFlags, col1 As Integer, col2 As Integer)
            If (order And (SortFlags.Ascending Or SortFlags.Descending)) = 0 Then Return
            Dim keys As New List(Of Integer)
            For c As Integer = col1 To col2
                keys.Add(c)
            Next
            Dim compare As Comparison(Of Row) =
                Function(a, b)
                    For Each c As Integer In keys
                        Dim result As Integer = CompareValues(Item(a.m_index, c), Item(b.m_index, c))
                        If result <> 0 Then Return result
                    Next
                    Return 0
                End Function
            Dim data As IEnumerable(Of Row) = m_rows.List.Skip(m_rows.Fixed)
            Dim comparer As IComparer(Of Row) = System.Collections.Generic.Comparer(Of Row).Create(compare)
            data = If((order And SortFlags.Descending) <> 0, data.OrderByDescending(Function(r) r, comparer), data.OrderBy(Function(r) r, comparer))
            m_rows.List = m_rows.List.Take(m_rows.Fixed).Concat(data.ToList()).ToList()
            NumberRows()
            ClearSort()
            For Each c As Integer In keys
                m_cols.List(c).m_sort = order
            Next
            m_sortColumn = m_cols.List(col1)
            ShowColumns()
        End Sub

        Private Shared Function CompareValues(a As Object, b As Object) As Integer
            If a Is Nothing Then Return If(b Is Nothing, 0, -1)
            If b Is Nothing Then Return 1
            If TypeOf a Is String OrElse TypeOf b Is String OrElse a.GetType() IsNot b.GetType() OrElse Not TypeOf a Is IComparable Then
                Return String.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture)
            End If
            Return DirectCast(a, IComparable).CompareTo(b)
        End Function

        Private Sub ClearSort()
            m_sortColumn = Nothing
            For Each c As Column In m_cols.List
                c.m_sort = SortFlags.None
            Next
        End Sub

        ''' <summary>The column of the last sort, or Nothing.</summary>
        Public ReadOnly Property SortColumn As Column
            Get
                Return m_sortColumn
            End Get
        End Property

        ''' <summary>Setting "" drops the sort, so the rows follow the DataTable order again.</summary>
        Public WriteOnly Property SortDefinition As String
            Set(value As String)
                ' A non-empty definition is ignored and the rows stay as they are, whereas the
                ' ComponentOne grid sorts by the definition it is given.
                If Not String.IsNullOrEmpty(value) Then Return
                ClearSort()
                LoadTableRows()
                ShowColumns()
            End Set
        End Property

        Public Property AllowSorting As AllowSortingEnum = AllowSortingEnum.SingleColumn

        ''' <summary>A click on a sortable header sorts that column, ascending first, and raises BeforeSort/AfterSort.</summary>
        Private Sub View_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            If AllowSorting = AllowSortingEnum.None OrElse e.Button <> MouseButtons.Left Then Return
            Dim c As Column = m_cols.List(e.ColumnIndex + m_cols.Fixed)
            If Not c.AllowSorting Then Return
            Dim order As SortFlags = If(c Is m_sortColumn AndAlso c.m_sort = SortFlags.Ascending, SortFlags.Descending, SortFlags.Ascending)
            Dim args As New SortColEventArgs(c.Index, order)
            RaiseEvent BeforeSort(Me, args)
            Sort(order, c.Index)
            RaiseEvent AfterSort(Me, args)
        End Sub
#End Region

#Region "Cursor and selection"
        ''' <summary>The cursor row; setting it selects that row alone.</summary>
        Public Property Row As Integer
            Get
                Return m_row
            End Get
            Set(value As Integer)
                m_row = value
                m_rowSel = value
                SelectCursorRange()
            End Set
        End Property

        ''' <summary>The other end of the selection; setting it selects Row to RowSel.</summary>
        Public Property RowSel As Integer
            Get
                Return m_rowSel
            End Get
            Set(value As Integer)
                m_rowSel = value
                SelectCursorRange()
            End Set
        End Property

        Public Property Col As Integer
            Get
                Return m_col
            End Get
            Set(value As Integer)
                m_col = value
            End Set
        End Property

        ''' <summary>The rows from Row to RowSel (no cursor counts as the header row 0).</summary>
        Public ReadOnly Property Selection As CellRange
            Get
                Return New CellRange(Math.Max(0, Math.Min(m_row, m_rowSel)), Math.Max(0, Math.Max(m_row, m_rowSel)))
            End Get
        End Property

        ''' <summary>
        ''' colSel is ignored and whole rows from row to rowSel are selected; with show set, only
        ''' vertical scrolling happens (see ShowCell).
        ''' </summary>
        Public Overloads Sub [Select](row As Integer, col As Integer, rowSel As Integer, colSel As Integer, show As Boolean)
            m_row = row
            m_col = col
            m_rowSel = rowSel
            SelectCursorRange()
            If show Then ShowCell(row, col)
        End Sub

        ''' <summary>Scrolls the grid so the cell's row is in view.</summary>
        Public Sub ShowCell(row As Integer, col As Integer)
            ' Only the row is brought into view and the col argument is ignored, so a column that
            ' is out of sight stays hidden; the ComponentOne grid also scrolls sideways to the
            ' column.
            Dim viewRow As Integer = row - m_rows.Fixed
            If m_view.IsHandleCreated AndAlso viewRow >= 0 AndAlso viewRow < m_view.RowCount Then
                m_view.FirstDisplayedScrollingRowIndex = viewRow
            End If
        End Sub

        Private Sub SelectCursorRange()
            Dim top As Integer = Math.Min(m_row, m_rowSel)
            Dim bottom As Integer = Math.Max(m_row, m_rowSel)
            For Each r As Row In m_rows.List
                r.m_selected = r.m_index >= m_rows.Fixed AndAlso r.m_index >= top AndAlso r.m_index <= bottom
            Next
            ShowSelection()
            RaiseEvent AfterSelChange(Me, New RangeEventArgs())
        End Sub

        Public Property SelectionMode As SelectionModeEnum
            Get
                Return m_selectionMode
            End Get
            Set(value As SelectionModeEnum)
                m_selectionMode = value
                m_view.MultiSelect = (value = SelectionModeEnum.ListBox)
            End Set
        End Property

        ''' <summary>A selection made with mouse or keyboard sets the rows' Selected flags and the cursor.</summary>
        Private Sub View_SelectionChanged(sender As Object, e As EventArgs)
            If m_updatingView Then Return
            Dim chosen As New HashSet(Of Integer)
            For Each vr As DataGridViewRow In m_view.SelectedRows
                chosen.Add(vr.Index + m_rows.Fixed)
            Next
            For Each r As Row In m_rows.List
                r.m_selected = chosen.Contains(r.m_index)
            Next
            If m_view.CurrentCell IsNot Nothing Then
                m_row = m_view.CurrentCell.RowIndex + m_rows.Fixed
                m_rowSel = m_row
                m_col = m_view.CurrentCell.ColumnIndex + m_cols.Fixed
            End If
            RaiseEvent AfterSelChange(Me, New RangeEventArgs())
        End Sub
#End Region

#Region "Errors"
        ''' <summary>While True the grid asks GetCellErrorInfo for each data cell and marks the cells with an error text.</summary>
        Public Property ShowErrors As Boolean
            Get
                Return m_showErrors
            End Get
            Set(value As Boolean)
                m_showErrors = value
                m_view.Invalidate()
            End Set
        End Property

        ''' <summary>Asks GetCellErrorInfo for a data cell's error text ("" when none).</summary>
        Private Function CellErrorText(viewRow As Integer, viewCol As Integer) As String
            If Not m_showErrors OrElse viewRow < 0 OrElse viewCol < 0 Then Return ""
            Dim args As New GetErrorInfoEventArgs(viewRow + m_rows.Fixed, viewCol + m_cols.Fixed)
            RaiseEvent GetCellErrorInfo(Me, args)
            Return If(args.ErrorText, "")
        End Function

        ''' <summary>Paints a red error mark at the right of a cell that has an error text.</summary>
        Private Sub View_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
            If CellErrorText(e.RowIndex, e.ColumnIndex) = "" Then Return
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ErrorIcon)
            Dim size As Integer = Math.Min(12, e.CellBounds.Height - 4)
            Dim mark As New Rectangle(e.CellBounds.Right - size - 3, e.CellBounds.Top + (e.CellBounds.Height - size) \ 2, size, size)
            e.Graphics.FillEllipse(Brushes.Red, mark)
            Using font As New Font(FontFamily.GenericSansSerif, size * 0.6F, FontStyle.Bold, GraphicsUnit.Pixel)
                TextRenderer.DrawText(e.Graphics, "!", font, mark, Color.White, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End Using
            e.Handled = True
        End Sub

        ''' <summary>Shows a cell's error text as the grid's tooltip while the mouse is over it.</summary>
        Private Sub View_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs)
            m_errorTip.SetToolTip(m_view, CellErrorText(e.RowIndex, e.ColumnIndex))
        End Sub
#End Region

#Region "Showing the model in the DataGridView"
        ''' <summary>Builds the DataGridView columns from the scrollable grid columns.</summary>
        Private Sub ShowColumns()
            m_updatingView = True
            Dim scrollable As Integer = Math.Max(0, m_cols.List.Count - m_cols.Fixed)
            Dim rebuild As Boolean = m_view.Columns.Count <> scrollable
            For i As Integer = 0 To scrollable - 1
                If rebuild Then Exit For
                rebuild = (TypeOf m_view.Columns(i) Is DataGridViewCheckBoxColumn) <> (m_cols.List(i + m_cols.Fixed).DataType Is GetType(Boolean))
            Next
            If rebuild Then
                m_view.RowCount = 0
                m_view.Columns.Clear()
                For i As Integer = 0 To scrollable - 1
                    Dim vc As DataGridViewColumn
                    If m_cols.List(i + m_cols.Fixed).DataType Is GetType(Boolean) Then
                        vc = New DataGridViewCheckBoxColumn()
                    Else
                        vc = New DataGridViewTextBoxColumn()
                    End If
                    vc.SortMode = DataGridViewColumnSortMode.Programmatic
                    vc.MinimumWidth = 2
                    m_view.Columns.Add(vc)
                Next
            End If
            ' The fixed columns become the DataGridView's row-header strip, which shows none of
            ' their cells, so values stored in them stay readable through Item but are never
            ' painted; the ComponentOne grid draws the contents of fixed cells.
            m_view.RowHeadersVisible = m_cols.Fixed > 0
            For i As Integer = 0 To scrollable - 1
                Dim c As Column = m_cols.List(i + m_cols.Fixed)
                Dim vc As DataGridViewColumn = m_view.Columns(i)
                vc.HeaderText = c.Caption
                vc.ValueType = c.DataType
                vc.Name = c.Name
                vc.Visible = c.Visible
                vc.Width = Math.Max(c.Width, 2)
                vc.ReadOnly = Not (m_allowEditing AndAlso c.AllowEditing)
                vc.HeaderCell.SortGlyphDirection = If(c.m_sort = SortFlags.Ascending, SortOrder.Ascending, If(c.m_sort = SortFlags.Descending, SortOrder.Descending, SortOrder.None))
            Next
            m_updatingView = False
            ShowRows()
        End Sub

        ''' <summary>Called when a column property changes.</summary>
        Friend Sub ShowColumn(c As Column)
            If m_cols.List.Contains(c) Then ShowColumns()
        End Sub

        Private Sub ShowRows()
            m_updatingView = True
            Dim count As Integer = If(m_view.Columns.Count = 0, 0, m_rows.List.Count - m_rows.Fixed)
            If m_view.RowCount <> count Then m_view.RowCount = count
            m_updatingView = False
            ShowSelection()
        End Sub

        ''' <summary>Copies the rows' Selected flags to the DataGridView and repaints.</summary>
        Friend Sub ShowSelection()
            m_updatingView = True
            m_view.ClearSelection()
            For Each r As Row In m_rows.List
                If r.m_selected AndAlso r.m_index >= m_rows.Fixed AndAlso r.m_index - m_rows.Fixed < m_view.RowCount Then
                    m_view.Rows(r.m_index - m_rows.Fixed).Selected = True
                End If
            Next
            m_updatingView = False
            m_view.Invalidate()
        End Sub

        Friend Sub ShowRowSelection(r As Row)
            Dim viewRow As Integer = r.m_index - m_rows.Fixed
            If viewRow < 0 OrElse viewRow >= m_view.RowCount Then Return
            m_updatingView = True
            m_view.Rows(viewRow).Selected = r.m_selected
            m_updatingView = False
        End Sub

        ''' <summary>
        ''' Rows are never shorter than the font height plus 6, so DefaultSize acts only as a lower
        ''' limit: with DefaultSize 17 and a font height of 15, rows come out 21 pixels high. In the
        ''' ComponentOne grid, DefaultSize sets the row height itself.
        ''' </summary>
        Friend Sub ApplyRowHeight()
            ' Mono's DataGridView leaves out text that does not fit a row, so rows keep room for one line.
            m_view.RowTemplate.Height = Math.Max(m_rows.DefaultSize, m_view.Font.Height + 6)
        End Sub

        Private Sub View_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs)
            Dim row As Integer = e.RowIndex + m_rows.Fixed
            Dim col As Integer = e.ColumnIndex + m_cols.Fixed
            If row < m_rows.List.Count AndAlso col < m_cols.List.Count Then e.Value = Item(row, col)
        End Sub

        ''' <summary>A user's edit reaches the model, then AfterEdit.</summary>
        Private Sub View_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs)
            Dim row As Integer = e.RowIndex + m_rows.Fixed
            Dim col As Integer = e.ColumnIndex + m_cols.Fixed
            Item(row, col) = e.Value
            RaiseEvent AfterEdit(Me, New RowColEventArgs(row, col))
        End Sub

        ''' <summary>A click on a check box commits it at once, as in the C1 grid.</summary>
        Private Sub View_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)
            If m_view.IsCurrentCellInEditMode AndAlso TypeOf m_view.CurrentCell Is DataGridViewCheckBoxCell Then m_view.EndEdit()
        End Sub

        Private Sub View_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs)
            If m_updatingView Then Return
            m_cols.List(e.Column.Index + m_cols.Fixed).SetWidthFromView(e.Column.Width)
        End Sub
#End Region

#Region "Settings kept for the designer"
        Public Property AllowEditing As Boolean
            Get
                Return m_allowEditing
            End Get
            Set(value As Boolean)
                m_allowEditing = value
                ShowColumns()
            End Set
        End Property

        Public Property AllowResizing As AllowResizingEnum
            Get
                ' Reading always gives Both, and setting any value, None included, turns column
                ' resizing on while rows stay unresizable; the ComponentOne grid follows the value
                ' it is given.
                Return AllowResizingEnum.Both
            End Get
            Set(value As AllowResizingEnum)
                m_view.AllowUserToResizeColumns = True
            End Set
        End Property

        ''' <summary>
        ''' These settings are stored and change nothing here: rows cannot be dragged, there are no
        ''' clipboard keys, typing does not search, the last column is not stretched, truncated
        ''' cells get no labels and the style is not applied. In the ComponentOne grid each of them
        ''' changes how the grid behaves or looks.
        ''' </summary>
        Public Property AllowDragging As AllowDraggingEnum
        Public Property AutoClipboard As Boolean
        Public Property AutoSearch As AutoSearchEnum
        Public Property ExtendLastCol As Boolean
        Public Property ScrollOptions As ScrollFlags
        Public Property ShowCellLabels As Boolean
        Public Property VisualStyle As VisualStyle
        Public Property UseCompatibleTextRendering As Boolean

        Public ReadOnly Property ColumnPickerInfo As ColumnPickerInfo
            Get
                Return m_columnPickerInfo
            End Get
        End Property

        ''' <summary>Setting True again repaints the grid.</summary>
        Public Property Redraw As Boolean
            Get
                Return m_redraw
            End Get
            Set(value As Boolean)
                ' Setting False does not stop painting here, because every change still repaints
                ' the grid at once; the ComponentOne grid holds painting back until Redraw is set
                ' to True again.
                m_redraw = value
                If value Then m_view.Invalidate()
            End Set
        End Property

        ''' <summary>Rows hold one line of text, so the default height already fits them.</summary>
        Public Sub AutoSizeRows()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
#End Region

    End Class

End Namespace
