' Stand-in for ComponentOne's C1List (outside code that can't be had here): a read-only
' DataGridView list filled through AddItem, with the caption as its header; while FetchRowStyles is
' set it raises FetchRowStyle for each row it paints, so a handler can change the row's font and
' colour.
Namespace C1.Win.C1List

    Public Enum DataModeEnum
        Normal = 0
        AddItem = 1
    End Enum

    Public Enum VisualStyle
        System = 0
        Office2007Blue = 1
    End Enum

    Public Class FetchRowStyleEventArgs
        Inherits EventArgs

        Private m_row As Integer
        Private m_cellStyle As DataGridViewCellStyle

        Public Sub New(ByVal row As Integer, ByVal cellStyle As DataGridViewCellStyle)
            m_row = row
            m_cellStyle = cellStyle
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return m_row
            End Get
        End Property

        ''' <summary>
        ''' The row's look (Font, ForeColor ...), changed in place by the handler.
        ''' </summary>
        Public ReadOnly Property CellStyle() As DataGridViewCellStyle
            Get
                Return m_cellStyle
            End Get
        End Property
    End Class

    Public Delegate Sub FetchRowStyleEventHandler(ByVal sender As Object, ByVal e As FetchRowStyleEventArgs)

    ''' <summary>
    ''' Print-preview placement, kept as the designer sets it (the stand-in does not print).
    ''' </summary>
    Public Class PreviewInfoSettings
        Public Location As Point
        Public Size As Size
        Public ZoomFactor As Double = 75
    End Class

    ''' <summary>
    ''' Print page settings, kept as the designer sets them (the stand-in does not print).
    ''' </summary>
    Public Class PrintInfoSettings
        Public PageSettings As System.Drawing.Printing.PageSettings
    End Class

    Public Class C1List
        Inherits DataGridView
        Implements System.ComponentModel.ISupportInitialize

        Private m_addItemSeparator As Char = ";"c
        Private m_caption As String = ""
        Private m_columnWidth As Integer = 100
        Private m_dataMode As DataModeEnum = DataModeEnum.Normal
        Private m_emptyRows As Boolean
        Private m_extendRightColumn As Boolean
        Private m_images As New List(Of Image)
        Private m_matchEntryTimeout As Long = 2000
        Private m_previewInfo As New PreviewInfoSettings
        Private m_printInfo As New PrintInfoSettings
        Private m_showHeaderCheckBox As Boolean
        Private m_visualStyle As VisualStyle = VisualStyle.System
        Private m_propBag As String = ""
        Private m_fetchRowStyles As Boolean
        Private m_columnHeaders As Boolean
        Private m_fitting As Boolean
        Private m_deadAreaBackColor As Color = SystemColors.ControlDark

        Public Event FetchRowStyle As FetchRowStyleEventHandler

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            RowHeadersVisible = False
            ColumnHeadersVisible = False
            [ReadOnly] = True
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
            ApplyBackground()
        End Sub

        ''' <summary>
        ''' Splits each added item into columns.
        ''' </summary>
        Public Property AddItemSeparator() As Char
            Get
                Return m_addItemSeparator
            End Get
            Set(ByVal value As Char)
                m_addItemSeparator = value
            End Set
        End Property

        ''' <summary>
        ''' The caption shows as the header of the first column; an empty caption hides the
        ''' header.
        ''' </summary>
        Public Property Caption() As String
            Get
                Return m_caption
            End Get
            Set(ByVal value As String)
                m_caption = value
                If ColumnCount > 0 Then Columns(0).HeaderText = value
                ApplyHeader()
            End Set
        End Property

        ''' <summary>
        ''' Caption height, with the same least height as ItemHeight.
        ''' </summary>
        Public Property CaptionHeight() As Integer
            Get
                Return ColumnHeadersHeight
            End Get
            Set(ByVal value As Integer)
                ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                ColumnHeadersHeight = Math.Max(value, Font.Height + 5)
            End Set
        End Property

        ''' <summary>
        ''' Row height; kept at least five pixels above the font's height, the least in which the
        ''' grid under Mono still draws a row's text.
        ''' </summary>
        Public Property ItemHeight() As Integer
            Get
                Return RowTemplate.Height
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(value, Font.Height + 5)
                RowTemplate.Height = value
                For Each row As DataGridViewRow In Rows
                    row.Height = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' The header row shows when asked for or when there is a caption.
        ''' </summary>
        Public Property ColumnHeaders() As Boolean
            Get
                Return m_columnHeaders
            End Get
            Set(ByVal value As Boolean)
                m_columnHeaders = value
                ApplyHeader()
            End Set
        End Property

        Private Sub ApplyHeader()
            ColumnHeadersVisible = (m_caption <> "" Or m_columnHeaders)
        End Sub

        Public Property ColumnWidth() As Integer
            Get
                Return m_columnWidth
            End Get
            Set(ByVal value As Integer)
                m_columnWidth = value
                For Each column As DataGridViewColumn In Columns
                    column.Width = value
                Next
            End Set
        End Property

        Public Property DataMode() As DataModeEnum
            Get
                Return m_dataMode
            End Get
            Set(ByVal value As DataModeEnum)
                m_dataMode = value
            End Set
        End Property

        ''' <summary>
        ''' The colour of the area below the last row.
        ''' </summary>
        Public Property DeadAreaBackColor() As Color
            Get
                Return m_deadAreaBackColor
            End Get
            Set(ByVal value As Color)
                m_deadAreaBackColor = value
                ApplyBackground()
            End Set
        End Property

        Public Property EmptyRows() As Boolean
            Get
                Return m_emptyRows
            End Get
            Set(ByVal value As Boolean)
                m_emptyRows = value
                ApplyBackground()
            End Set
        End Property

        ''' <summary>
        ''' With EmptyRows the space below the last row looks like empty rows, else it shows the
        ''' dead-area colour.
        ''' </summary>
        Private Sub ApplyBackground()
            If m_emptyRows Then
                BackgroundColor = DefaultCellStyle.BackColor
            Else
                BackgroundColor = m_deadAreaBackColor
            End If
        End Sub

        ''' <summary>
        ''' The last column fills the width left over.
        ''' </summary>
        Public Property ExtendRightColumn() As Boolean
            Get
                Return m_extendRightColumn
            End Get
            Set(ByVal value As Boolean)
                m_extendRightColumn = value
                ApplyColumnWidths()
            End Set
        End Property

        Public ReadOnly Property Images() As List(Of Image)
            Get
                Return m_images
            End Get
        End Property

        Public Property MatchEntryTimeout() As Long
            Get
                Return m_matchEntryTimeout
            End Get
            Set(ByVal value As Long)
                m_matchEntryTimeout = value
            End Set
        End Property

        Public ReadOnly Property PreviewInfo() As PreviewInfoSettings
            Get
                Return m_previewInfo
            End Get
        End Property

        Public ReadOnly Property PrintInfo() As PrintInfoSettings
            Get
                Return m_printInfo
            End Get
        End Property

        Public Property RowSubDividerColor() As Color
            Get
                Return GridColor
            End Get
            Set(ByVal value As Color)
                GridColor = value
            End Set
        End Property

        Public Property ShowHeaderCheckBox() As Boolean
            Get
                Return m_showHeaderCheckBox
            End Get
            Set(ByVal value As Boolean)
                m_showHeaderCheckBox = value
            End Set
        End Property

        Public Property VisualStyle() As VisualStyle
            Get
                Return m_visualStyle
            End Get
            Set(ByVal value As VisualStyle)
                m_visualStyle = value
            End Set
        End Property

        ''' <summary>
        ''' The designer's saved layout text, kept as given.
        ''' </summary>
        Public Property PropBag() As String
            Get
                Return m_propBag
            End Get
            Set(ByVal value As String)
                m_propBag = value
            End Set
        End Property

        Public Property FetchRowStyles() As Boolean
            Get
                Return m_fetchRowStyles
            End Get
            Set(ByVal value As Boolean)
                m_fetchRowStyles = value
                Invalidate()
            End Set
        End Property

        Public Sub ClearItems()
            Rows.Clear()
        End Sub

        ''' <summary>
        ''' Adds a row; AddItemSeparator splits the text into columns.
        ''' </summary>
        Public Sub AddItem(ByVal item As String)
            Dim parts() As String = item.Split(m_addItemSeparator)
            While ColumnCount < parts.Length
                Dim column As New DataGridViewTextBoxColumn
                column.SortMode = DataGridViewColumnSortMode.NotSortable
                column.Width = m_columnWidth
                If ColumnCount = 0 Then column.HeaderText = m_caption
                Columns.Add(column)
                ApplyColumnWidths()
            End While
            Dim index As Integer = Rows.Add()
            For i As Integer = 0 To parts.Length - 1
                Rows(index).Cells(i).Value = parts(i)
            Next
        End Sub

        ''' <summary>
        ''' With ExtendRightColumn, the last column is widened to the list's right edge.
        ''' </summary>
        Private Sub ApplyColumnWidths()
            If Not m_extendRightColumn Or m_fitting Or ColumnCount = 0 Then Exit Sub
            Dim used As Integer = 0
            For i As Integer = 0 To ColumnCount - 2
                used += Columns(i).Width
            Next
            Dim room As Integer = ClientSize.Width - used - 2
            If VerticalScrollBar.Visible Then room -= VerticalScrollBar.Width
            room = Math.Max(room, Columns(ColumnCount - 1).MinimumWidth)
            If Columns(ColumnCount - 1).Width = room Then Exit Sub
            m_fitting = True
            Columns(ColumnCount - 1).Width = room
            m_fitting = False
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            ApplyColumnWidths()
        End Sub

        Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If m_fetchRowStyles AndAlso e.RowIndex >= 0 Then
                RaiseEvent FetchRowStyle(Me, New FetchRowStyleEventArgs(e.RowIndex, e.CellStyle))
            End If
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
