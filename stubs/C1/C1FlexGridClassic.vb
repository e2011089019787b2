' Stand-in for ComponentOne's C1FlexGridClassic (outside code that can't be had here): the same
' DataGridView-based grid as the C1FlexGrid stand-in, with the classic members the forms use
' (Rows and Cols as numbers, ColumnCollection, Cell, Editable ...).
Namespace C1.Win.C1FlexGrid.Classic

    Public Enum AutoSizeSettings
        flexAutoSizeColWidth = 0
        flexAutoSizeRowHeight = 1
    End Enum

    Public Enum EditableSettings
        flexEDNone = 0
        flexEDKbdMouse = 2
    End Enum

    Public Enum CellPropertySettings
        flexcpText = 0
    End Enum

    Public Class C1FlexGridClassic
        Inherits C1.Win.C1FlexGrid.C1FlexGridBase

        Private m_columns As C1.Win.C1FlexGrid.ColumnCollection
        Private m_autoResize As Boolean
        Private m_autoSizeMode As AutoSizeSettings = AutoSizeSettings.flexAutoSizeColWidth
        Private m_editable As EditableSettings = EditableSettings.flexEDKbdMouse
        Private m_allowSelection As Boolean = True
        Private m_allowBigSelection As Boolean = True
        Private m_gridColorFixed As Color = SystemColors.ControlDark
        Private m_nodeClosedPicture As Image
        Private m_nodeOpenPicture As Image
        Private m_outlineCol As Integer = -1
        Private m_treeColor As Color = Color.DarkGray

        Public Sub New()
            m_columns = New C1.Win.C1FlexGrid.ColumnCollection(Me)
        End Sub

        ''' <summary>
        ''' Number of rows, the fixed header row included.
        ''' </summary>
        Public Shadows Property Rows() As Integer
            Get
                Return RowCountWithHeader
            End Get
            Set(ByVal value As Integer)
                SetRowCount(value)
            End Set
        End Property

        Public Property Cols() As Integer
            Get
                Return ColumnCount
            End Get
            Set(ByVal value As Integer)
                SetColCount(value)
            End Set
        End Property

        Public ReadOnly Property ColumnCollection() As C1.Win.C1FlexGrid.ColumnCollection
            Get
                Return m_columns
            End Get
        End Property

        ''' <summary>
        ''' flexcpText: the cell's value as text ("True"/"False" in a Boolean column); row 0 gives
        ''' the caption.
        ''' </summary>
        Public ReadOnly Property Cell(ByVal setting As CellPropertySettings, ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Dim value As Object = GetData(row, col)
                If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
                Return CStr(value)
            End Get
        End Property

        ''' <summary>
        ''' With AutoResize on and AutoSizeMode flexAutoSizeRowHeight, row heights follow their
        ''' contents.
        ''' </summary>
        Public Property AutoResize() As Boolean
            Get
                Return m_autoResize
            End Get
            Set(ByVal value As Boolean)
                m_autoResize = value
                ApplyAutoSize()
            End Set
        End Property

        Public Shadows Property AutoSizeMode() As AutoSizeSettings
            Get
                Return m_autoSizeMode
            End Get
            Set(ByVal value As AutoSizeSettings)
                m_autoSizeMode = value
                ApplyAutoSize()
            End Set
        End Property

        Private Sub ApplyAutoSize()
            If m_autoResize And m_autoSizeMode = AutoSizeSettings.flexAutoSizeRowHeight Then
                AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            Else
                AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            End If
        End Sub

        ''' <summary>
        ''' flexEDNone stops the user's edits; the other setting lets check boxes be clicked.
        ''' </summary>
        Public Property Editable() As EditableSettings
            Get
                Return m_editable
            End Get
            Set(ByVal value As EditableSettings)
                m_editable = value
                m_editingAllowed = (value <> EditableSettings.flexEDNone)
            End Set
        End Property

        ''' <summary>
        ''' Without selection the current cell is not highlighted.
        ''' </summary>
        Public Property AllowSelection() As Boolean
            Get
                Return m_allowSelection
            End Get
            Set(ByVal value As Boolean)
                m_allowSelection = value
                If value Then
                    DefaultCellStyle.SelectionBackColor = SystemColors.Highlight
                    DefaultCellStyle.SelectionForeColor = SystemColors.HighlightText
                Else
                    DefaultCellStyle.SelectionBackColor = DefaultCellStyle.BackColor
                    DefaultCellStyle.SelectionForeColor = DefaultCellStyle.ForeColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Whole-row/column selection from the headers; the stand-in selects single cells only.
        ''' </summary>
        Public Property AllowBigSelection() As Boolean
            Get
                Return m_allowBigSelection
            End Get
            Set(ByVal value As Boolean)
                m_allowBigSelection = value
            End Set
        End Property

        ''' <summary>
        ''' Fixed columns show as the row-header column.
        ''' </summary>
        Public Property FixedCols() As Integer
            Get
                Return If(RowHeadersVisible, 1, 0)
            End Get
            Set(ByVal value As Integer)
                RowHeadersVisible = (value > 0)
            End Set
        End Property

        ' Outline (tree) and fixed-cell colours: the stand-in draws no tree, so these are kept as
        ' the designer gives them.
        Public Property GridColorFixed() As Color
            Get
                Return m_gridColorFixed
            End Get
            Set(ByVal value As Color)
                m_gridColorFixed = value
            End Set
        End Property

        Public Property NodeClosedPicture() As Image
            Get
                Return m_nodeClosedPicture
            End Get
            Set(ByVal value As Image)
                m_nodeClosedPicture = value
            End Set
        End Property

        Public Property NodeOpenPicture() As Image
            Get
                Return m_nodeOpenPicture
            End Get
            Set(ByVal value As Image)
                m_nodeOpenPicture = value
            End Set
        End Property

        Public Property OutlineCol() As Integer
            Get
                Return m_outlineCol
            End Get
            Set(ByVal value As Integer)
                m_outlineCol = value
            End Set
        End Property

        Public Property TreeColor() As Color
            Get
                Return m_treeColor
            End Get
            Set(ByVal value As Color)
                m_treeColor = value
            End Set
        End Property

    End Class

End Namespace
