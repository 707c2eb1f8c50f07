' Stand-in for the ComponentOne FlexGrid (classic) grid control: a grid of text cells with fixed
' header rows and columns, a current row chosen by click, and a vertical scroll bar.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid.Util.BaseControls

Namespace C1.Win.C1FlexGrid.Classic

    Public Class C1FlexGridClassic
        Inherits Control
        Implements ISupportInitialize

        Private Const DefaultColWidth As Integer = 64
        Private Const RowHeight As Integer = 18

        Private _cells(,) As String = New String(-1, -1) {}
        Private _colWidths As New List(Of Integer)
        Private _fixedRows As Integer = 1
        Private _fixedCols As Integer = 1
        Private _row As Integer = -1
        Private _rowSel As Integer = -1
        Private _topRow As Integer
        Private ReadOnly _scroll As New VScrollBar()

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            BackColor = SystemColors.Window
            _scroll.Dock = DockStyle.Right
            _scroll.Visible = False
            AddHandler _scroll.ValueChanged, Sub() TopRow = _scroll.Value
            Controls.Add(_scroll)
        End Sub

        Public Property BackColorFixed As Color = SystemColors.Control
        Public Property GridColorFixed As Color = SystemColors.ControlDark
        Public Property TreeColor As Color = Color.DarkGray
        Public Shadows Property BorderStyle As BorderStyleEnum
        Public Property FocusRect As FocusRectEnum
        Public Property HighLight As HighLightEnum
        Public Property SelectionMode As SelModeSettings
        Public Property ShowThemedHeaders As ShowThemedHeadersEnum
        Public Property ShowSort As Boolean = True
        Public Property OutlineCol As Integer
        Public Property NodeOpenPicture As Image
        Public Property NodeClosedPicture As Image
        ''' <summary>Column layout as the designer stored it; kept as given.</summary>
        Public Property ColumnInfo As String
        ''' <summary>Cell styles as the designer stored them; kept as given.</summary>
        Public Property StyleInfo As String

        Private _scrollBars As ScrollBars = ScrollBars.Both
        Public Property ScrollBars As ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(ByVal value As ScrollBars)
                _scrollBars = value
                UpdateScrollBar()
            End Set
        End Property

        ''' <summary>Number of rows, fixed rows included; cell texts of the remaining rows are kept.</summary>
        Public Property Rows As Integer
            Get
                Return _cells.GetLength(0)
            End Get
            Set(ByVal value As Integer)
                ResizeCells(value, Cols)
                If _row >= value Then Row = value - 1
                If _row < 0 AndAlso value > _fixedRows Then Row = _fixedRows
            End Set
        End Property

        ''' <summary>Number of columns, fixed columns included.</summary>
        Public Property Cols As Integer
            Get
                Return _cells.GetLength(1)
            End Get
            Set(ByVal value As Integer)
                ResizeCells(Rows, value)
                While _colWidths.Count < value
                    _colWidths.Add(DefaultColWidth)
                End While
                If _colWidths.Count > value Then _colWidths.RemoveRange(value, _colWidths.Count - value)
            End Set
        End Property

        Public Property FixedRows As Integer
            Get
                Return _fixedRows
            End Get
            Set(ByVal value As Integer)
                _fixedRows = value
                If _row >= 0 AndAlso _row < value Then Row = If(Rows > value, value, -1)
                If _row < 0 AndAlso Rows > value Then Row = value
                Invalidate()
            End Set
        End Property

        Public Property FixedCols As Integer
            Get
                Return _fixedCols
            End Get
            Set(ByVal value As Integer)
                _fixedCols = value
                Invalidate()
            End Set
        End Property

        Public Property TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            Get
                CheckCell(row, col)
                Return If(_cells(row, col), "")
            End Get
            Set(ByVal value As String)
                CheckCell(row, col)
                _cells(row, col) = value
                Invalidate()
            End Set
        End Property

        Public Property ColWidth(ByVal col As Integer) As Integer
            Get
                CheckCell(0, col, False)
                Return _colWidths(col)
            End Get
            Set(ByVal value As Integer)
                CheckCell(0, col, False)
                _colWidths(col) = Math.Max(0, value)
                Invalidate()
            End Set
        End Property

        ''' <summary>The current row, -1 for none; setting it selects that row alone.</summary>
        Public Property Row As Integer
            Get
                Return _row
            End Get
            Set(ByVal value As Integer)
                If value < -1 OrElse value >= Rows Then Throw New ArgumentOutOfRangeException(NameOf(value))
                _row = value
                _rowSel = value
                ShowRow(value)
                Invalidate()
            End Set
        End Property

        ''' <summary>The other end of the selected row range.</summary>
        Public Property RowSel As Integer
            Get
                Return _rowSel
            End Get
            Set(ByVal value As Integer)
                If value < -1 OrElse value >= Rows Then Throw New ArgumentOutOfRangeException(NameOf(value))
                _rowSel = value
                Invalidate()
            End Set
        End Property

        Private Property TopRow As Integer
            Get
                Return _topRow
            End Get
            Set(ByVal value As Integer)
                _topRow = Math.Max(0, Math.Min(value, Math.Max(0, Rows - _fixedRows - VisibleRows())))
                Invalidate()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout()
            UpdateScrollBar()
        End Sub

        Private Sub ResizeCells(ByVal rowCount As Integer, ByVal colCount As Integer)
            If rowCount < 0 OrElse colCount < 0 Then Throw New ArgumentOutOfRangeException()
            Dim cells(rowCount - 1, colCount - 1) As String
            For r As Integer = 0 To Math.Min(rowCount, Rows) - 1
                For c As Integer = 0 To Math.Min(colCount, Cols) - 1
                    cells(r, c) = _cells(r, c)
                Next
            Next
            _cells = cells
            UpdateScrollBar()
            Invalidate()
        End Sub

        Private Sub CheckCell(ByVal row As Integer, ByVal col As Integer, Optional ByVal checkRow As Boolean = True)
            If (checkRow AndAlso (row < 0 OrElse row >= Rows)) OrElse col < 0 OrElse col >= Cols Then
                Throw New IndexOutOfRangeException("Cell " & row & ", " & col & " is outside the grid.")
            End If
        End Sub

        ' Rows below the fixed rows that fit into the control.
        Private Function VisibleRows() As Integer
            Return Math.Max(1, (ClientSize.Height - _fixedRows * RowHeight) \ RowHeight)
        End Function

        Private Sub ShowRow(ByVal r As Integer)
            If r < _fixedRows Then Return
            Dim scrolled As Integer = r - _fixedRows
            If scrolled < _topRow Then
                TopRow = scrolled
            ElseIf scrolled >= _topRow + VisibleRows() Then
                TopRow = scrolled - VisibleRows() + 1
            End If
            If _scroll.Visible Then _scroll.Value = Math.Min(_topRow, _scroll.Maximum)
        End Sub

        Private Sub UpdateScrollBar()
            Dim hidden As Integer = Rows - _fixedRows - VisibleRows()
            _scroll.Visible = (_scrollBars = ScrollBars.Vertical OrElse _scrollBars = ScrollBars.Both) AndAlso hidden > 0
            If _scroll.Visible Then
                _scroll.Minimum = 0
                _scroll.LargeChange = VisibleRows()
                _scroll.Maximum = hidden + _scroll.LargeChange - 1
            Else
                _topRow = 0
            End If
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            UpdateScrollBar()
        End Sub

        ' Grid row shown at display line y (fixed rows first, then the scrolled rows), or -1.
        Private Function RowAt(ByVal y As Integer) As Integer
            Dim line As Integer = y \ RowHeight
            If line < _fixedRows Then Return If(line < Rows, line, -1)
            Dim r As Integer = line + _topRow
            Return If(r < Rows, r, -1)
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Dim r As Integer = RowAt(e.Y)
            If r >= _fixedRows Then Row = r
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            Using gridPen As New Pen(GridColorFixed), fixedBrush As New SolidBrush(BackColorFixed)
                Dim y As Integer = 0
                Dim r As Integer = 0
                While r < Rows AndAlso y < ClientSize.Height
                    If r = _fixedRows Then r += _topRow
                    If r >= Rows Then Exit While
                    Dim selected As Boolean = HighLight <> HighLightEnum.Never AndAlso r >= _fixedRows AndAlso
                        r >= Math.Min(_row, _rowSel) AndAlso r <= Math.Max(_row, _rowSel) AndAlso _row >= 0
                    Dim x As Integer = 0
                    For c As Integer = 0 To Cols - 1
                        Dim cell As New Rectangle(x, y, _colWidths(c), RowHeight)
                        If r < _fixedRows OrElse c < _fixedCols Then
                            g.FillRectangle(fixedBrush, cell)
                        ElseIf selected Then
                            g.FillRectangle(SystemBrushes.Highlight, cell)
                        End If
                        TextRenderer.DrawText(g, If(_cells(r, c), ""), Font, cell,
                            If(selected AndAlso c >= _fixedCols, SystemColors.HighlightText, ForeColor),
                            TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
                        g.DrawRectangle(gridPen, cell)
                        x += _colWidths(c)
                    Next
                    y += RowHeight
                    r += 1
                End While
            End Using
            If BorderStyle <> BorderStyleEnum.None Then
                ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            End If
        End Sub

    End Class

End Namespace
