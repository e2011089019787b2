' Stand-in for ComponentOne's C1FlexGrid (outside code that can't be had here): a DataGridView whose
' row 0 is the fixed header row (the column captions), so data rows count from 1 as in the real
' grid. A column whose DataType is Boolean shows check boxes; a click (or Space) on such a cell
' raises BeforeEdit, ValidateEdit and AfterEdit around the change, as a user edit does. Other cells
' are read-only here.
Namespace C1.Win.C1FlexGrid

    Public Enum CheckEnum
        None = 0
        Checked = 1
        Unchecked = 2
    End Enum

    <Flags()>
    Public Enum ClearFlags
        Content = 1
        Style = 2
        UserData = 4
    End Enum

    ''' <summary>
    ''' C1FlexGrid's FocusRectEnum offers more styles. Here None only hides the focus cues, and
    ''' Light keeps the DataGridView's usual ones.
    ''' </summary>
    Public Enum FocusRectEnum
        None = 0
        Light = 1
    End Enum

    Public Class RowColEventArgs
        Inherits EventArgs

        Private m_row As Integer
        Private m_col As Integer
        Private m_cancel As Boolean

        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            m_row = row
            m_col = col
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return m_row
            End Get
        End Property

        Public ReadOnly Property Col() As Integer
            Get
                Return m_col
            End Get
        End Property

        Public Property Cancel() As Boolean
            Get
                Return m_cancel
            End Get
            Set(ByVal value As Boolean)
                m_cancel = value
            End Set
        End Property
    End Class

    Public Class ValidateEditEventArgs
        Inherits RowColEventArgs

        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Delegate Sub RowColEventHandler(ByVal sender As Object, ByVal e As RowColEventArgs)
    Public Delegate Sub ValidateEditEventHandler(ByVal sender As Object, ByVal e As ValidateEditEventArgs)

    ''' <summary>
    ''' A named look (fore colour and font) that SetCellStyle puts on cells.
    ''' </summary>
    Public Class CellStyle

        Friend ReadOnly GridStyle As New DataGridViewCellStyle

        Public Property ForeColor() As Color
            Get
                Return GridStyle.ForeColor
            End Get
            Set(ByVal value As Color)
                GridStyle.ForeColor = value
            End Set
        End Property

        Public Property Font() As Font
            Get
                Return GridStyle.Font
            End Get
            Set(ByVal value As Font)
                GridStyle.Font = value
            End Set
        End Property
    End Class

    Public Class CellStyleCollection

        Private m_styles As New Dictionary(Of String, CellStyle)

        ''' <summary>
        ''' This collection can only add styles. Unlike C1FlexGrid's Styles, it has no indexer, so a
        ''' style cannot be fetched again by its name.
        ''' </summary>
        Public Function Add(ByVal name As String) As CellStyle
            Dim style As New CellStyle
            m_styles(name) = style
            Return style
        End Function
    End Class

    ''' <summary>
    ''' One column of the grid, seen through its index.
    ''' </summary>
    Public Class Column

        Private m_grid As C1FlexGridBase
        Private m_index As Integer

        Friend Sub New(ByVal grid As C1FlexGridBase, ByVal index As Integer)
            m_grid = grid
            m_index = index
        End Sub

        Private ReadOnly Property GridColumn() As DataGridViewColumn
            Get
                Return m_grid.Columns(m_index)
            End Get
        End Property

        Public Property Name() As String
            Get
                Return GridColumn.Name
            End Get
            Set(ByVal value As String)
                GridColumn.Name = value
            End Set
        End Property

        Public Property Caption() As String
            Get
                Return GridColumn.HeaderText
            End Get
            Set(ByVal value As String)
                GridColumn.HeaderText = value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return GridColumn.Visible
            End Get
            Set(ByVal value As Boolean)
                GridColumn.Visible = value
                m_grid.ApplyExtendLastCol()
            End Set
        End Property

        Public Property Width() As Integer
            Get
                Return GridColumn.Width
            End Get
            Set(ByVal value As Integer)
                GridColumn.Width = value
            End Set
        End Property

        Public Property DataType() As Type
            Get
                Return GridColumn.ValueType
            End Get
            Set(ByVal value As Type)
                m_grid.SetColumnType(m_index, value)
            End Set
        End Property
    End Class

    Public Class ColumnCollection

        Private m_grid As C1FlexGridBase

        Friend Sub New(ByVal grid As C1FlexGridBase)
            m_grid = grid
        End Sub

        ''' <summary>
        ''' This stub has no fixed columns, so column 0 is the first data column. C1FlexGrid counts
        ''' its fixed columns in Cols.Count.
        ''' </summary>
        Public Property Count() As Integer
            Get
                Return m_grid.ColumnCount
            End Get
            Set(ByVal value As Integer)
                m_grid.SetColCount(value)
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                Return New Column(m_grid, index)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The rows, the fixed header row included: Count 1 means no data rows.
    ''' </summary>
    Public Class RowCollection

        Private m_grid As C1FlexGridBase

        Friend Sub New(ByVal grid As C1FlexGridBase)
            m_grid = grid
        End Sub

        Public Property Count() As Integer
            Get
                Return m_grid.RowCountWithHeader
            End Get
            Set(ByVal value As Integer)
                m_grid.SetRowCount(value)
            End Set
        End Property

        ''' <summary>
        ''' Height of new rows, in pixels.
        ''' </summary>
        Public Property DefaultSize() As Integer
            Get
                Return m_grid.RowTemplate.Height
            End Get
            Set(ByVal value As Integer)
                ' Here only rows added afterwards take this height. In C1FlexGrid, rows that have
                ' no height of their own follow DefaultSize.
                m_grid.RowTemplate.Height = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' What both grids share: rows and columns, cell data, check boxes, styles and edit events.
    ''' Grid rows count from the header row (0); the DataGridView's own rows are the data rows.
    ''' </summary>
    Public Class C1FlexGridBase
        Inherits DataGridView
        Implements System.ComponentModel.ISupportInitialize

        Private m_extendLastCol As Boolean
        Private m_focusRect As FocusRectEnum = FocusRectEnum.Light
        Private m_columnInfo As String = ""
        Private m_fitting As Boolean
        Friend m_editingAllowed As Boolean = True

        Public Event BeforeEdit As RowColEventHandler
        Public Event ValidateEdit As ValidateEditEventHandler
        Public Event AfterEdit As RowColEventHandler

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            RowHeadersVisible = False
            [ReadOnly] = True
            MultiSelect = False
            SelectionMode = DataGridViewSelectionMode.CellSelect
            BackgroundColor = SystemColors.Window
        End Sub

        ''' <summary>
        ''' The designer's column layout text, kept as given.
        ''' </summary>
        Public Property ColumnInfo() As String
            Get
                Return m_columnInfo
            End Get
            Set(ByVal value As String)
                ' The text is only stored. C1FlexGrid builds its column layout from ColumnInfo,
                ' but this grid's columns are not changed by it.
                m_columnInfo = value
            End Set
        End Property

        ''' <summary>
        ''' The last visible column fills the width left over.
        ''' </summary>
        Public Property ExtendLastCol() As Boolean
            Get
                Return m_extendLastCol
            End Get
            Set(ByVal value As Boolean)
                m_extendLastCol = value
                ApplyExtendLastCol()
            End Set
        End Property

        Public Property FocusRect() As FocusRectEnum
            Get
                Return m_focusRect
            End Get
            Set(ByVal value As FocusRectEnum)
                m_focusRect = value
                Invalidate()
            End Set
        End Property

        Protected Overrides ReadOnly Property ShowFocusCues() As Boolean
            Get
                Return m_focusRect <> FocusRectEnum.None AndAlso MyBase.ShowFocusCues
            End Get
        End Property

        Friend ReadOnly Property RowCountWithHeader() As Integer
            Get
                Return MyBase.Rows.Count + 1
            End Get
        End Property

        Friend Sub SetRowCount(ByVal count As Integer)
            Dim dataRows As Integer = Math.Max(count - 1, 0)
            While MyBase.Rows.Count > dataRows
                MyBase.Rows.RemoveAt(MyBase.Rows.Count - 1)
            End While
            If MyBase.Rows.Count < dataRows AndAlso ColumnCount > 0 Then
                MyBase.Rows.Add(dataRows - MyBase.Rows.Count)
            End If
        End Sub

        Friend Sub SetColCount(ByVal count As Integer)
            While ColumnCount > count
                Columns.RemoveAt(ColumnCount - 1)
            End While
            While ColumnCount < count
                Dim column As New DataGridViewTextBoxColumn
                column.SortMode = DataGridViewColumnSortMode.NotSortable
                Columns.Add(column)
            End While
            ApplyExtendLastCol()
        End Sub

        ''' <summary>
        ''' A Boolean column becomes a check-box column (and back), keeping its name, caption,
        ''' width, visibility and values.
        ''' </summary>
        Friend Sub SetColumnType(ByVal index As Integer, ByVal valueType As Type)
            Dim old As DataGridViewColumn = Columns(index)
            Dim isCheck As Boolean = TypeOf old Is DataGridViewCheckBoxColumn
            Dim column As DataGridViewColumn
            If valueType Is GetType(Boolean) And Not isCheck Then
                column = New DataGridViewCheckBoxColumn
            ElseIf valueType IsNot GetType(Boolean) And isCheck Then
                column = New DataGridViewTextBoxColumn
            Else
                old.ValueType = valueType
                Exit Sub
            End If
            Dim values As New List(Of Object)
            For Each row As DataGridViewRow In MyBase.Rows
                values.Add(row.Cells(index).Value)
            Next
            column.Name = old.Name
            column.HeaderText = old.HeaderText
            column.Width = old.Width
            column.Visible = old.Visible
            column.SortMode = DataGridViewColumnSortMode.NotSortable
            column.ValueType = valueType
            Columns.RemoveAt(index)
            Columns.Insert(index, column)
            For i As Integer = 0 To values.Count - 1
                MyBase.Rows(i).Cells(index).Value = ConvertValue(index, values(i))
            Next
            ApplyExtendLastCol()
        End Sub

        ''' <summary>
        ''' With ExtendLastCol, the last visible column is widened to the grid's right edge.
        ''' </summary>
        Friend Sub ApplyExtendLastCol()
            If Not m_extendLastCol Or m_fitting Then Exit Sub
            Dim last As DataGridViewColumn = Nothing
            For Each column As DataGridViewColumn In Columns
                If column.Visible AndAlso (last Is Nothing OrElse column.DisplayIndex > last.DisplayIndex) Then last = column
            Next
            If last Is Nothing Then Exit Sub
            Dim used As Integer = If(RowHeadersVisible, RowHeadersWidth, 0)
            For Each column As DataGridViewColumn In Columns
                If column.Visible And column IsNot last Then used += column.Width
            Next
            Dim room As Integer = ClientSize.Width - used - 2
            If VerticalScrollBar.Visible Then room -= VerticalScrollBar.Width
            room = Math.Max(room, last.MinimumWidth)
            If last.Width = room Then Exit Sub
            m_fitting = True
            last.Width = room
            m_fitting = False
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            ApplyExtendLastCol()
        End Sub

        Protected Overrides Sub OnColumnWidthChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnWidthChanged(e)
            ApplyExtendLastCol()
        End Sub

        Private Function ConvertValue(ByVal col As Integer, ByVal value As Object) As Object
            If TypeOf Columns(col) Is DataGridViewCheckBoxColumn Then
                If value Is Nothing OrElse TypeOf value Is DBNull OrElse CStr(value) = "" Then Return False
                Return CBool(value)
            End If
            Return value
        End Function

        Private Function GridCell(ByVal row As Integer, ByVal col As Integer) As DataGridViewCell
            Return MyBase.Rows(row - 1).Cells(col)
        End Function

        ''' <summary>
        ''' Adds a data row; the text holds the cells' values separated by tabs.
        ''' </summary>
        Public Sub AddItem(ByVal item As String)
            Dim parts() As String = item.Split(ControlChars.Tab)
            Dim index As Integer = MyBase.Rows.Add()
            For col As Integer = 0 To Math.Min(parts.Length, ColumnCount) - 1
                MyBase.Rows(index).Cells(col).Value = ConvertValue(col, parts(col))
            Next
        End Sub

        ''' <summary>
        ''' Clears what the flags name from every data cell: values, styles or user data (the
        ''' cells' Tag).
        ''' </summary>
        Public Sub Clear(ByVal flags As ClearFlags)
            For Each row As DataGridViewRow In MyBase.Rows
                For Each cell As DataGridViewCell In row.Cells
                    If (flags And ClearFlags.Content) <> 0 Then cell.Value = ConvertValue(cell.ColumnIndex, Nothing)
                    If (flags And ClearFlags.Style) <> 0 Then cell.Style = Nothing
                    If (flags And ClearFlags.UserData) <> 0 Then cell.Tag = Nothing
                Next
            Next
        End Sub

        ''' <summary>
        ''' The cell's value; row 0 gives the column caption.
        ''' </summary>
        Public Function GetData(ByVal row As Integer, ByVal col As Integer) As Object
            If row = 0 Then Return Columns(col).HeaderText
            Return GridCell(row, col).Value
        End Function

        Public Function GetCellCheck(ByVal row As Integer, ByVal col As Integer) As CheckEnum
            If row = 0 OrElse Not TypeOf Columns(col) Is DataGridViewCheckBoxColumn Then Return CheckEnum.None
            If CBool(ConvertValue(col, GridCell(row, col).Value)) Then Return CheckEnum.Checked
            Return CheckEnum.Unchecked
        End Function

        Public Sub SetCellCheck(ByVal row As Integer, ByVal col As Integer, ByVal check As CheckEnum)
            ' Here None is ignored, whereas C1FlexGrid removes the cell's check box. Only Boolean
            ' columns show boxes in this stub, so on any other column the Boolean is just stored
            ' as the cell's value and GetCellCheck still gives None. C1FlexGrid can give any cell
            ' a check box.
            If check = CheckEnum.None Then Exit Sub
            GridCell(row, col).Value = ConvertValue(col, check = CheckEnum.Checked)
        End Sub

        ''' <summary>
        ''' Puts the style's look on the cell; Nothing gives back the grid's own look.
        ''' </summary>
        Public Sub SetCellStyle(ByVal row As Integer, ByVal col As Integer, ByVal style As CellStyle)
            If style Is Nothing Then
                GridCell(row, col).Style = Nothing
            Else
                GridCell(row, col).Style = style.GridStyle
            End If
        End Sub

        Public Sub AutoSizeRows()
            AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
        End Sub

        Protected Overrides Sub OnCellMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseClick(e)
            If e.Button = MouseButtons.Left AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                EditCell(e.RowIndex + 1, e.ColumnIndex)
            End If
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.Space AndAlso CurrentCell IsNot Nothing Then
                EditCell(CurrentCell.RowIndex + 1, CurrentCell.ColumnIndex)
                e.Handled = True
            End If
        End Sub

        ''' <summary>
        ''' A user edit of a check-box cell: BeforeEdit may cancel it, ValidateEdit may refuse
        ''' it, and AfterEdit follows the change.
        ''' </summary>
        Private Sub EditCell(ByVal row As Integer, ByVal col As Integer)
            If Not m_editingAllowed OrElse Not TypeOf Columns(col) Is DataGridViewCheckBoxColumn Then Exit Sub

            Dim before As New RowColEventArgs(row, col)
            RaiseEvent BeforeEdit(Me, before)
            If before.Cancel Then Exit Sub

            Dim validate As New ValidateEditEventArgs(row, col)
            RaiseEvent ValidateEdit(Me, validate)
            If validate.Cancel Then Exit Sub

            GridCell(row, col).Value = Not CBool(ConvertValue(col, GridCell(row, col).Value))
            RaiseEvent AfterEdit(Me, New RowColEventArgs(row, col))
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class C1FlexGrid
        Inherits C1FlexGridBase

        Private m_rows As RowCollection
        Private m_cols As ColumnCollection
        Private m_styles As New CellStyleCollection

        Public Sub New()
            m_rows = New RowCollection(Me)
            m_cols = New ColumnCollection(Me)
        End Sub

        Public Shadows ReadOnly Property Rows() As RowCollection
            Get
                Return m_rows
            End Get
        End Property

        Public ReadOnly Property Cols() As ColumnCollection
            Get
                Return m_cols
            End Get
        End Property

        Public ReadOnly Property Styles() As CellStyleCollection
            Get
                Return m_styles
            End Get
        End Property

    End Class

End Namespace
