' Stands in for ComponentOne's C1FlexGrid: the grid control itself. It keeps the cells in its rows,
' paints them (header rows and columns, gridlines, text, images, check boxes, style colours, the
' selection), scrolls with two scroll bars while the header rows and columns stay in place, and
' toggles check-box cells on a click, raising BeforeEdit and AfterEdit.
Option Strict On

Imports System.ComponentModel

Namespace C1.Win.C1FlexGrid

    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Friend Const DefaultColumnWidth As Integer = 80
        Private Const CheckBoxSize As Integer = 13

        Private ReadOnly _cols As ColumnCollection
        Private ReadOnly _rows As RowCollection
        Private ReadOnly _styles As CellStyleCollection
        Private ReadOnly _vs As VScrollBar
        Private ReadOnly _hs As HScrollBar
        Private _needV As Boolean
        Private _needH As Boolean

        Private _initDepth As Integer
        Private _redraw As Boolean = True
        Private _rowSel As Integer = 1
        Private _colSel As Integer = 1
        Private _mouseRow As Integer = -1
        Private _mouseCol As Integer = -1

        Private _columnInfo As String = ""
        Private _styleInfo As String = ""
        Private _autoResize As Boolean
        Private _allowEditing As Boolean = True
        Private _showCursor As Boolean
        Private _selectionMode As SelectionModeEnum = SelectionModeEnum.Default
        Private _showButtons As ShowButtonsEnum = ShowButtonsEnum.WhenEditing
        Private _allowDragging As AllowDraggingEnum = AllowDraggingEnum.None
        Private _allowFreezing As AllowFreezingEnum = AllowFreezingEnum.None
        Private _allowMerging As AllowMergingEnum = AllowMergingEnum.None
        Private _allowSorting As AllowSortingEnum = AllowSortingEnum.None

        ''' <summary>Raised before a check-box cell is toggled by a click.</summary>
        Public Event BeforeEdit As RowColEventHandler
        ''' <summary>Raised after a check-box cell was toggled by a click.</summary>
        Public Event AfterEdit As RowColEventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or
                     ControlStyles.Selectable, True)
            MyBase.BackColor = SystemColors.Window
            _cols = New ColumnCollection(Me)
            _rows = New RowCollection(Me)
            _styles = New CellStyleCollection(Me)
            _cols.Count = 10
            _rows.Count = 50

            _vs = New VScrollBar()
            _vs.Visible = False
            _vs.TabStop = False
            _hs = New HScrollBar()
            _hs.Visible = False
            _hs.TabStop = False
            AddHandler _vs.ValueChanged, AddressOf ScrollChanged
            AddHandler _hs.ValueChanged, AddressOf ScrollChanged
            Controls.Add(_vs)
            Controls.Add(_hs)
        End Sub

#Region "Structure and data"

        Public ReadOnly Property Rows() As RowCollection
            Get
                Return _rows
            End Get
        End Property

        Public ReadOnly Property Cols() As ColumnCollection
            Get
                Return _cols
            End Get
        End Property

        Public ReadOnly Property Styles() As CellStyleCollection
            Get
                Return _styles
            End Get
        End Property

        ''' <summary>The cell at row, col; row counts the fixed rows too.</summary>
        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Return _rows(row)(col)
            End Get
            Set(ByVal value As Object)
                _rows(row)(col) = value
            End Set
        End Property

        ''' <summary>The cell at row in the column named colName.</summary>
        Public Function GetData(ByVal row As Integer, ByVal colName As String) As Object
            Dim col As Integer = _cols.IndexOf(colName)
            If col < 0 Then Throw New ArgumentException("No column named '" & colName & "'.", "colName")
            Return _rows(row)(col)
        End Function

        ''' <summary>Appends a row; items(k) goes to column k.</summary>
        Public Function AddItem(ByVal items() As Object) As Row
            Return AddItem(items, _rows.Count, 0)
        End Function

        ''' <summary>Inserts a row at index; items(k) goes to column colStart + k.</summary>
        Public Function AddItem(ByVal items() As Object, ByVal index As Integer, ByVal colStart As Integer) As Row
            Dim r As Row = _rows.Insert(index)
            If items IsNot Nothing Then
                For k As Integer = 0 To items.Length - 1
                    Dim c As Integer = colStart + k
                    If c < 0 Then Continue For
                    If c >= _cols.Count Then Exit For
                    r(c) = items(k)
                Next
            End If
            Return r
        End Function

        ''' <summary>Empties every cell: values, styles and user data. Rows and columns stay.</summary>
        Public Sub Clear()
            For Each r As Row In _rows.List
                For c As Integer = 0 To r.Cells.Length - 1
                    r.Cells(c) = Nothing
                Next
            Next
            RefreshCells()
        End Sub

        ''' <summary>Clears what flags names from the one cell at row, col.</summary>
        Public Sub Clear(ByVal flags As ClearFlags, ByVal row As Integer, ByVal col As Integer)
            Dim cell As CellData = GetCell(row, col, False)
            If cell Is Nothing Then Return
            If (flags And ClearFlags.Content) <> 0 Then cell.Value = Nothing
            If (flags And ClearFlags.Style) <> 0 Then cell.Style = Nothing
            If (flags And ClearFlags.UserData) <> 0 Then cell.UserData = Nothing
            RefreshCells()
        End Sub

        Public Function GetCellRange(ByVal row As Integer, ByVal col As Integer) As CellRange
            Return New CellRange(Me, row, col, row, col)
        End Function

        Public Function GetCellRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As CellRange
            Return New CellRange(Me, r1, c1, r2, c2)
        End Function

        Friend Function GetCell(ByVal row As Integer, ByVal col As Integer, ByVal create As Boolean) As CellData
            If row < 0 OrElse row >= _rows.Count Then Return Nothing
            Return _rows.List(row).GetCell(col, create)
        End Function

#End Region

#Region "Settings"

        ''' <summary>"count,fixed,...": sets the number of columns and of fixed columns.</summary>
        Public Property ColumnInfo() As String
            Get
                Return _columnInfo
            End Get
            Set(ByVal value As String)
                _columnInfo = If(value, "")
                Dim parts() As String = _columnInfo.Split(","c)
                Dim n As Integer
                ' Only the first two comma-separated values, the column count and the fixed count,
                ' are read; C1FlexGrid also applies the column definitions that follow in the
                ' string, which this stub ignores.
                If parts.Length > 0 AndAlso Integer.TryParse(parts(0).Trim(), n) AndAlso n >= 0 Then _cols.Count = n
                If parts.Length > 1 AndAlso Integer.TryParse(parts(1).Trim(), n) AndAlso n >= 0 Then _cols.Fixed = n
            End Set
        End Property

        ''' <summary>Kept as given; not interpreted.</summary>
        Public Property StyleInfo() As String
            Get
                Return _styleInfo
            End Get
            Set(ByVal value As String)
                ' The string is only stored here, so Styles gets nothing from it, while C1FlexGrid
                ' parses StyleInfo into its named styles.
                _styleInfo = If(value, "")
            End Set
        End Property

        ''' <summary>Kept only; columns are not resized automatically.</summary>
        Public Property AutoResize() As Boolean
            Get
                Return _autoResize
            End Get
            Set(ByVal value As Boolean)
                _autoResize = value
            End Set
        End Property

        ''' <summary>While False the grid does not repaint on changes; setting True repaints.</summary>
        Public Property Redraw() As Boolean
            Get
                Return _redraw
            End Get
            Set(ByVal value As Boolean)
                _redraw = value
                RefreshLayout()
            End Set
        End Property

        ''' <summary>The selected row (the row last clicked).</summary>
        Public Property RowSel() As Integer
            Get
                Return _rowSel
            End Get
            Set(ByVal value As Integer)
                _rowSel = value
                RefreshCells()
            End Set
        End Property

        Public Property SelectionMode() As SelectionModeEnum
            Get
                Return _selectionMode
            End Get
            Set(ByVal value As SelectionModeEnum)
                _selectionMode = value
                RefreshCells()
            End Set
        End Property

        Public Property ShowButtons() As ShowButtonsEnum
            Get
                Return _showButtons
            End Get
            Set(ByVal value As ShowButtonsEnum)
                ' Stored only; this stub never draws cell buttons, unlike C1FlexGrid.
                _showButtons = value
            End Set
        End Property

        ''' <summary>Shows a marker in the header column of the selected row.</summary>
        Public Property ShowCursor() As Boolean
            Get
                Return _showCursor
            End Get
            Set(ByVal value As Boolean)
                _showCursor = value
                RefreshCells()
            End Set
        End Property

        ''' <summary>With the column's AllowEditing, lets a click toggle check-box cells.</summary>
        Public Property AllowEditing() As Boolean
            Get
                Return _allowEditing
            End Get
            Set(ByVal value As Boolean)
                _allowEditing = value
            End Set
        End Property

        Public Property AllowDragging() As AllowDraggingEnum
            Get
                Return _allowDragging
            End Get
            Set(ByVal value As AllowDraggingEnum)
                ' Stored only; columns cannot be dragged in this stub, unlike C1FlexGrid.
                _allowDragging = value
            End Set
        End Property

        Public Property AllowFreezing() As AllowFreezingEnum
            Get
                Return _allowFreezing
            End Get
            Set(ByVal value As AllowFreezingEnum)
                _allowFreezing = value
            End Set
        End Property

        ''' <summary>Anything but None merges equal neighbouring header cells (fixed rows only).</summary>
        Public Property AllowMerging() As AllowMergingEnum
            Get
                Return _allowMerging
            End Get
            Set(ByVal value As AllowMergingEnum)
                ' Every mode other than None acts alike here; in C1FlexGrid the modes differ, and
                ' some, such as Free, also merge equal scrollable cells.
                _allowMerging = value
                RefreshCells()
            End Set
        End Property

        Public Property AllowSorting() As AllowSortingEnum
            Get
                Return _allowSorting
            End Get
            Set(ByVal value As AllowSortingEnum)
                ' Stored only; clicking a header never sorts here, whereas C1FlexGrid sorts by
                ' that column when sorting is allowed.
                _allowSorting = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initDepth += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initDepth > 0 Then _initDepth -= 1
            RefreshLayout()
        End Sub

#End Region

#Region "Mouse"

        ''' <summary>Row under the mouse pointer, -1 when none.</summary>
        Public ReadOnly Property MouseRow() As Integer
            Get
                Return _mouseRow
            End Get
        End Property

        ''' <summary>Column under the mouse pointer, -1 when none.</summary>
        Public ReadOnly Property MouseCol() As Integer
            Get
                Return _mouseCol
            End Get
        End Property

        ''' <summary>The row and column at client point x, y (-1 where there is none).</summary>
        Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As HitTestInfo
            Dim l As GridLayout = GetLayout()
            If x < 0 OrElse y < 0 OrElse x >= l.ViewW OrElse y >= l.ViewH Then Return New HitTestInfo(-1, -1)
            Dim row As Integer = -1
            Dim first As Integer = If(y < l.FixedH, 0, l.FixedRows)
            Dim last As Integer = If(y < l.FixedH, l.FixedRows, _rows.Count) - 1
            For r As Integer = first To last
                If l.RowH(r) > 0 AndAlso y >= l.RowTop(r) AndAlso y < l.RowTop(r) + l.RowH(r) Then
                    row = r
                    Exit For
                End If
            Next
            Dim col As Integer = -1
            first = If(x < l.FixedW, 0, l.FixedCols)
            last = If(x < l.FixedW, l.FixedCols, _cols.Count) - 1
            For c As Integer = first To last
                If l.ColW(c) > 0 AndAlso x >= l.ColLeft(c) AndAlso x < l.ColLeft(c) + l.ColW(c) Then
                    col = c
                    Exit For
                End If
            Next
            Return New HitTestInfo(row, col)
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then
                If CanFocus Then Focus()
                Dim hit As HitTestInfo = HitTest(e.X, e.Y)
                If hit.Row >= _rows.Fixed AndAlso hit.Col >= 0 Then
                    _rowSel = hit.Row
                    _colSel = hit.Col
                    RefreshCells()
                    Dim column As Column = _cols(hit.Col)
                    ' A click toggles only check-box cells; this stub has no editor for other
                    ' cells, while C1FlexGrid opens a text editor when editing is allowed.
                    If hit.Col >= _cols.Fixed AndAlso column.IsBoolean AndAlso _allowEditing AndAlso column.AllowEditing Then
                        ToggleCheck(hit.Row, hit.Col)
                    End If
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Private Sub ToggleCheck(ByVal row As Integer, ByVal col As Integer)
            ' The toggle below goes ahead whatever the BeforeEdit handler does with its arguments;
            ' in C1FlexGrid, setting Cancel there stops the edit.
            RaiseEvent BeforeEdit(Me, New RowColEventArgs(row, col))
            ' The handler may have changed rows; only toggle a cell that is still there.
            If row < _rows.Count AndAlso col < _cols.Count Then
                _rows(row)(col) = Not ToBool(_rows(row)(col))
            End If
            RaiseEvent AfterEdit(Me, New RowColEventArgs(row, col))
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            Dim hit As HitTestInfo = HitTest(e.X, e.Y)
            _mouseRow = hit.Row
            _mouseCol = hit.Col
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            _mouseRow = -1
            _mouseCol = -1
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            If _needV Then
                Dim v As Integer = _vs.Value - (e.Delta \ 120) * 3 * _rows.DefaultSize
                _vs.Value = Math.Max(0, Math.Min(v, _vs.Maximum - _vs.LargeChange + 1))
            End If
            MyBase.OnMouseWheel(e)
        End Sub

#End Region

#Region "Layout and scrolling"

        Private Class GridLayout
            Public RowTop() As Integer
            Public RowH() As Integer
            Public ColLeft() As Integer
            Public ColW() As Integer
            Public FixedRows As Integer
            Public FixedCols As Integer
            Public FixedH As Integer
            Public FixedW As Integer
            Public ScrollH As Integer
            Public ScrollW As Integer
            ' Client area left for cells (without the scroll bars).
            Public ViewW As Integer
            Public ViewH As Integer
        End Class

        Private Function GetLayout() As GridLayout
            Dim l As New GridLayout
            Dim nr As Integer = _rows.Count
            Dim nc As Integer = _cols.Count
            l.FixedRows = Math.Min(_rows.Fixed, nr)
            l.FixedCols = Math.Min(_cols.Fixed, nc)
            ReDim l.RowTop(nr - 1)
            ReDim l.RowH(nr - 1)
            ReDim l.ColLeft(nc - 1)
            ReDim l.ColW(nc - 1)
            For r As Integer = 0 To nr - 1
                ' Every visible row is Rows.DefaultSize tall here; C1FlexGrid lets each row have
                ' its own height.
                l.RowH(r) = If(_rows.List(r).Visible, _rows.DefaultSize, 0)
                If r < l.FixedRows Then l.FixedH += l.RowH(r) Else l.ScrollH += l.RowH(r)
            Next
            For c As Integer = 0 To nc - 1
                l.ColW(c) = _cols.List(c).Width
                If c < l.FixedCols Then l.FixedW += l.ColW(c) Else l.ScrollW += l.ColW(c)
            Next
            Dim vOff As Integer = If(_needV, _vs.Value, 0)
            Dim hOff As Integer = If(_needH, _hs.Value, 0)
            Dim y As Integer = 0
            For r As Integer = 0 To nr - 1
                If r = l.FixedRows Then y = l.FixedH - vOff
                l.RowTop(r) = y
                y += l.RowH(r)
            Next
            Dim x As Integer = 0
            For c As Integer = 0 To nc - 1
                If c = l.FixedCols Then x = l.FixedW - hOff
                l.ColLeft(c) = x
                x += l.ColW(c)
            Next
            l.ViewW = ClientSize.Width - If(_needV, _vs.Width, 0)
            l.ViewH = ClientSize.Height - If(_needH, _hs.Height, 0)
            Return l
        End Function

        Private ReadOnly Property Suspended() As Boolean
            Get
                Return _initDepth > 0 OrElse Not _redraw OrElse _vs Is Nothing
            End Get
        End Property

        ''' <summary>Called when sizes or counts change: fixes the selection and scroll bars, repaints.</summary>
        Friend Sub RefreshLayout()
            If _rowSel >= _rows.Count Then _rowSel = _rows.Count - 1
            If Suspended Then Return
            UpdateScrollBars()
            Invalidate()
        End Sub

        ''' <summary>Called when cell contents or looks change: repaints.</summary>
        Friend Sub RefreshCells()
            If Suspended Then Return
            Invalidate()
        End Sub

        Private Sub UpdateScrollBars()
            _needV = False
            _needH = False
            Dim l As GridLayout = GetLayout()
            Dim cw As Integer = ClientSize.Width
            Dim ch As Integer = ClientSize.Height
            Dim vw As Integer = SystemInformation.VerticalScrollBarWidth
            Dim hh As Integer = SystemInformation.HorizontalScrollBarHeight
            ' Showing one bar narrows the room for the other direction, so decide twice.
            For pass As Integer = 1 To 2
                Dim availW As Integer = cw - If(_needV, vw, 0)
                Dim availH As Integer = ch - If(_needH, hh, 0)
                _needH = l.FixedW + l.ScrollW > availW
                _needV = l.FixedH + l.ScrollH > availH
            Next
            Dim viewW As Integer = Math.Max(cw - If(_needV, vw, 0), 0)
            Dim viewH As Integer = Math.Max(ch - If(_needH, hh, 0), 0)
            SetBar(_vs, _needV, l.ScrollH, viewH - l.FixedH, _rows.DefaultSize, New Rectangle(cw - vw, 0, vw, viewH))
            SetBar(_hs, _needH, l.ScrollW, viewW - l.FixedW, 20, New Rectangle(0, ch - hh, viewW, hh))
        End Sub

        Private Sub SetBar(ByVal bar As ScrollBar, ByVal need As Boolean, ByVal content As Integer, ByVal view As Integer,
                           ByVal smallChange As Integer, ByVal bounds As Rectangle)
            If Not need Then
                bar.Value = 0
                bar.Visible = False
                Return
            End If
            view = Math.Max(view, 1)
            Dim maxValue As Integer = Math.Max(content - view, 0)
            If bar.Value > maxValue Then bar.Value = maxValue
            bar.Minimum = 0
            bar.Maximum = Math.Max(content - 1, 0)
            bar.LargeChange = view
            bar.SmallChange = Math.Max(Math.Min(smallChange, view), 1)
            bar.Bounds = bounds
            bar.Visible = True
        End Sub

        Private Sub ScrollChanged(ByVal sender As Object, ByVal e As EventArgs)
            Invalidate()
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            RefreshLayout()
        End Sub

#End Region

#Region "Painting"

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim l As GridLayout = GetLayout()
            Using b As New SolidBrush(BackColor)
                g.FillRectangle(b, ClientRectangle)
            End Using
            If _needV AndAlso _needH Then
                g.FillRectangle(SystemBrushes.Control, l.ViewW, l.ViewH, ClientSize.Width - l.ViewW, ClientSize.Height - l.ViewH)
            End If
            Dim fw As Integer = Math.Min(l.FixedW, l.ViewW)
            Dim fh As Integer = Math.Min(l.FixedH, l.ViewH)
            Dim nr As Integer = _rows.Count
            Dim nc As Integer = _cols.Count
            ' Scrollable cells first, then the header strips over them, then the corner.
            PaintArea(g, l, l.FixedRows, nr - 1, l.FixedCols, nc - 1, New Rectangle(fw, fh, l.ViewW - fw, l.ViewH - fh))
            PaintArea(g, l, 0, l.FixedRows - 1, l.FixedCols, nc - 1, New Rectangle(fw, 0, l.ViewW - fw, fh))
            PaintArea(g, l, l.FixedRows, nr - 1, 0, l.FixedCols - 1, New Rectangle(0, fh, fw, l.ViewH - fh))
            PaintArea(g, l, 0, l.FixedRows - 1, 0, l.FixedCols - 1, New Rectangle(0, 0, fw, fh))
            g.ResetClip()
            MyBase.OnPaint(e)
        End Sub

        Private Sub PaintArea(ByVal g As Graphics, ByVal l As GridLayout, ByVal r1 As Integer, ByVal r2 As Integer,
                              ByVal c1 As Integer, ByVal c2 As Integer, ByVal clip As Rectangle)
            If r2 < r1 OrElse c2 < c1 OrElse clip.Width <= 0 OrElse clip.Height <= 0 Then Return
            g.SetClip(clip)
            Dim merge As Boolean = _allowMerging <> AllowMergingEnum.None AndAlso r1 < l.FixedRows
            Dim covered As HashSet(Of Long) = Nothing
            If merge Then covered = New HashSet(Of Long)
            For r As Integer = r1 To r2
                If l.RowH(r) = 0 Then Continue For
                If l.RowTop(r) >= clip.Bottom Then Exit For
                If l.RowTop(r) + l.RowH(r) <= clip.Top Then Continue For
                For c As Integer = c1 To c2
                    If l.ColW(c) = 0 Then Continue For
                    If l.ColLeft(c) >= clip.Right Then Exit For
                    If l.ColLeft(c) + l.ColW(c) <= clip.Left Then Continue For
                    Dim rect As New Rectangle(l.ColLeft(c), l.RowTop(r), l.ColW(c), l.RowH(r))
                    If merge Then
                        If covered.Contains(Key(r, c)) Then Continue For
                        rect = MergedRect(l, r, c, r2, c2, covered)
                    End If
                    PaintCell(g, r, c, rect, r < l.FixedRows OrElse c < l.FixedCols)
                Next
            Next
        End Sub

        Private Shared Function Key(ByVal r As Integer, ByVal c As Integer) As Long
            Return (CLng(r) << 32) Or CLng(c)
        End Function

        ''' <summary>
        ''' Header cell (r, c) joined with the equal cells to its right (when the row allows merging)
        ''' and then with the equal rows below (when those columns allow merging).
        ''' </summary>
        Private Function MergedRect(ByVal l As GridLayout, ByVal r As Integer, ByVal c As Integer, ByVal rMax As Integer,
                                    ByVal cMax As Integer, ByVal covered As HashSet(Of Long)) As Rectangle
            Dim text As String = CellText(r, c)
            Dim cEnd As Integer = c
            If _rows.List(r).AllowMerging Then
                While cEnd < cMax AndAlso CellText(r, cEnd + 1) = text
                    cEnd += 1
                End While
            End If
            Dim rEnd As Integer = r
            Do While rEnd < rMax
                Dim same As Boolean = True
                For k As Integer = c To cEnd
                    If Not _cols.List(k).AllowMerging OrElse CellText(rEnd + 1, k) <> text Then
                        same = False
                        Exit For
                    End If
                Next
                If Not same Then Exit Do
                rEnd += 1
            Loop
            For rr As Integer = r To rEnd
                For cc As Integer = c To cEnd
                    covered.Add(Key(rr, cc))
                Next
            Next
            Return Rectangle.FromLTRB(l.ColLeft(c), l.RowTop(r), l.ColLeft(cEnd) + l.ColW(cEnd), l.RowTop(rEnd) + l.RowH(rEnd))
        End Function

        Private Function CellText(ByVal r As Integer, ByVal c As Integer) As String
            Dim cell As CellData = GetCell(r, c, False)
            If cell Is Nothing OrElse cell.Value Is Nothing Then Return ""
            Return Convert.ToString(cell.Value, Globalization.CultureInfo.CurrentCulture)
        End Function

        Private Function RowSelectMode() As Boolean
            Return _selectionMode = SelectionModeEnum.Row OrElse _selectionMode = SelectionModeEnum.RowRange OrElse
                   _selectionMode = SelectionModeEnum.ListBox
        End Function

        Private Sub PaintCell(ByVal g As Graphics, ByVal r As Integer, ByVal c As Integer, ByVal rect As Rectangle, ByVal isFixed As Boolean)
            Dim column As Column = _cols.List(c)
            Dim cell As CellData = _rows.List(r).GetCell(c, False)
            Dim value As Object = If(cell Is Nothing, Nothing, cell.Value)
            Dim cellStyle As CellStyle = If(cell Is Nothing, Nothing, cell.Style)
            Dim colStyle As CellStyle = If(isFixed, Nothing, column.StyleIfSet)

            Dim back As Color = If(isFixed, SystemColors.Control, BackColor)
            Dim fore As Color = ForeColor
            Dim wrap As Boolean = False
            For Each s As CellStyle In New CellStyle() {colStyle, cellStyle}
                If s Is Nothing Then Continue For
                If Not s.BackColor.IsEmpty Then back = s.BackColor
                If Not s.ForeColor.IsEmpty Then fore = s.ForeColor
                wrap = wrap OrElse s.WordWrap
            Next
            Dim selected As Boolean = Not isFixed AndAlso r = _rowSel
            If selected AndAlso RowSelectMode() Then
                back = SystemColors.Highlight
                fore = SystemColors.HighlightText
            End If

            Using b As New SolidBrush(back)
                g.FillRectangle(b, rect)
            End Using
            Dim inner As Rectangle = Rectangle.FromLTRB(rect.Left + 2, rect.Top + 1, rect.Right - 3, rect.Bottom - 2)

            Dim img As Image = TryCast(value, Image)
            If img IsNot Nothing Then
                DrawImage(g, img, inner, column.ImageAlign)
            ElseIf Not isFixed AndAlso column.IsBoolean Then
                Dim box As Rectangle = PlaceIn(New Size(CheckBoxSize, CheckBoxSize), inner, column.ImageAlign)
                ControlPaint.DrawCheckBox(g, box, If(ToBool(value), ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
            ElseIf value IsNot Nothing Then
                Dim text As String = Convert.ToString(value, Globalization.CultureInfo.CurrentCulture)
                Using sf As New StringFormat()
                    sf.Alignment = StringAlignment.Near
                    sf.LineAlignment = StringAlignment.Center
                    sf.Trimming = StringTrimming.EllipsisCharacter
                    If Not wrap Then sf.FormatFlags = StringFormatFlags.NoWrap
                    Using b As New SolidBrush(fore)
                        g.DrawString(text, Font, b, New RectangleF(inner.X, inner.Y, inner.Width, inner.Height), sf)
                    End Using
                End Using
            End If

            ' Gridlines on the right and bottom edge.
            Dim lineColor As Color = If(isFixed, SystemColors.ControlDark, Color.FromArgb(200, 200, 200))
            Using p As New Pen(lineColor)
                g.DrawLine(p, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                g.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
            End Using

            If selected AndAlso Not RowSelectMode() AndAlso c = _colSel Then
                Using p As New Pen(SystemColors.Highlight, 2)
                    g.DrawRectangle(p, rect.Left + 1, rect.Top + 1, rect.Width - 3, rect.Height - 3)
                End Using
            End If
            If _showCursor AndAlso c = 0 AndAlso c < _cols.Fixed AndAlso r = _rowSel AndAlso r >= _rows.Fixed Then
                ' A small right-pointing triangle marks the selected row.
                Dim cy As Integer = rect.Top + rect.Height \ 2
                Dim cx As Integer = rect.Right - 10
                g.FillPolygon(SystemBrushes.ControlText, New Point() {New Point(cx, cy - 4), New Point(cx + 4, cy), New Point(cx, cy + 4)})
            End If
        End Sub

        Private Shared Sub DrawImage(ByVal g As Graphics, ByVal img As Image, ByVal area As Rectangle, ByVal align As ImageAlignEnum)
            If area.Width <= 0 OrElse area.Height <= 0 Then Return
            Dim size As Size = img.Size
            ' Shrink, keeping the proportions, when the image is larger than the cell.
            Dim scale As Double = Math.Min(1.0, Math.Min(area.Width / CDbl(size.Width), area.Height / CDbl(size.Height)))
            size = New Size(Math.Max(1, CInt(size.Width * scale)), Math.Max(1, CInt(size.Height * scale)))
            g.DrawImage(img, PlaceIn(size, area, align))
        End Sub

        ''' <summary>Places something of the given size in area according to align.</summary>
        Private Shared Function PlaceIn(ByVal size As Size, ByVal area As Rectangle, ByVal align As ImageAlignEnum) As Rectangle
            Dim h As Integer = CInt(align) \ 3   ' 0 left, 1 center, 2 right
            Dim v As Integer = CInt(align) Mod 3 ' 0 top, 1 center, 2 bottom
            Dim x As Integer = area.Left + h * (area.Width - size.Width) \ 2
            Dim y As Integer = area.Top + v * (area.Height - size.Height) \ 2
            Return New Rectangle(x, y, size.Width, size.Height)
        End Function

        Friend Shared Function ToBool(ByVal value As Object) As Boolean
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return False
            If TypeOf value Is Boolean Then Return CBool(value)
            Try
                Return Convert.ToBoolean(value, Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

    End Class

End Namespace
