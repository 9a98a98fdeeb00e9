' Stands in for ComponentOne's C1FlexGrid: cell styles, the named style collection and cell
' ranges (a range carries user data and a style for its cells).
Option Strict On

Namespace C1.Win.C1FlexGrid

    ''' <summary>Look of a cell, a column or a named style. Empty colours mean "not set".</summary>
    Public Class CellStyle
        Private ReadOnly _name As String
        Private _textAlign As TextAlignEnum = TextAlignEnum.LeftCenter
        Private _wordWrap As Boolean
        Private _backColor As Color = Color.Empty
        Private _foreColor As Color = Color.Empty
        Friend Owner As C1FlexGrid

        Friend Sub New(ByVal owner As C1FlexGrid, ByVal name As String)
            Me.Owner = owner
            _name = name
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public Property TextAlign() As TextAlignEnum
            Get
                Return _textAlign
            End Get
            Set(ByVal value As TextAlignEnum)
                _textAlign = value
                Changed()
            End Set
        End Property

        Public Property WordWrap() As Boolean
            Get
                Return _wordWrap
            End Get
            Set(ByVal value As Boolean)
                _wordWrap = value
                Changed()
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                Return _backColor
            End Get
            Set(ByVal value As Color)
                _backColor = value
                Changed()
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return _foreColor
            End Get
            Set(ByVal value As Color)
                _foreColor = value
                Changed()
            End Set
        End Property

        Friend Function Copy(ByVal name As String) As CellStyle
            Dim s As New CellStyle(Owner, name)
            s._textAlign = _textAlign
            s._wordWrap = _wordWrap
            s._backColor = _backColor
            s._foreColor = _foreColor
            Return s
        End Function

        Private Sub Changed()
            If Owner IsNot Nothing Then Owner.RefreshCells()
        End Sub
    End Class

    ''' <summary>The grid's named styles (Styles.Add). Adding a name twice returns the first style.</summary>
    Public Class CellStyleCollection
        Private ReadOnly _owner As C1FlexGrid
        Private ReadOnly _styles As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal owner As C1FlexGrid)
            _owner = owner
        End Sub

        Public Function Add(ByVal name As String) As CellStyle
            Dim s As CellStyle = Nothing
            If name Is Nothing Then name = ""
            If Not _styles.TryGetValue(name, s) Then
                s = New CellStyle(_owner, name)
                _styles.Add(name, s)
            End If
            Return s
        End Function
    End Class

    ''' <summary>
    ''' A block of cells from (r1, c1) to (r2, c2). UserData and StyleNew act on the grid's cells,
    ''' so they are kept with the cells after the range object is gone. Parts of the range that lie
    ''' outside the grid are ignored.
    ''' </summary>
    Public Class CellRange
        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _r1 As Integer
        Private ReadOnly _c1 As Integer
        Private ReadOnly _r2 As Integer
        Private ReadOnly _c2 As Integer

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            _grid = grid
            _r1 = Math.Min(r1, r2)
            _r2 = Math.Max(r1, r2)
            _c1 = Math.Min(c1, c2)
            _c2 = Math.Max(c1, c2)
        End Sub

        ''' <summary>User data of the top-left cell; setting it sets every cell of the range.</summary>
        Public Property UserData() As Object
            Get
                Dim cell As CellData = _grid.GetCell(_r1, _c1, False)
                If cell Is Nothing Then Return Nothing
                Return cell.UserData
            End Get
            Set(ByVal value As Object)
                For Each cell As CellData In RangeCells()
                    cell.UserData = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' The range's own style. When all its cells already share one style that style is
        ''' returned; otherwise a new one (a copy of the top-left cell's style) is given to them all.
        ''' </summary>
        Public ReadOnly Property StyleNew() As CellStyle
            Get
                Dim cells As List(Of CellData) = RangeCells()
                If cells.Count = 0 Then Return New CellStyle(Nothing, "")
                Dim first As CellStyle = cells(0).Style
                Dim allSame As Boolean = first IsNot Nothing
                For Each cell As CellData In cells
                    If cell.Style IsNot first Then
                        allSame = False
                        Exit For
                    End If
                Next
                If allSame Then Return first
                Dim s As CellStyle
                If first Is Nothing Then
                    s = New CellStyle(_grid, "")
                Else
                    s = first.Copy("")
                End If
                For Each cell As CellData In cells
                    cell.Style = s
                Next
                _grid.RefreshCells()
                Return s
            End Get
        End Property

        Private Function RangeCells() As List(Of CellData)
            Dim list As New List(Of CellData)
            Dim lastRow As Integer = Math.Min(_r2, _grid.Rows.Count - 1)
            Dim lastCol As Integer = Math.Min(_c2, _grid.Cols.Count - 1)
            For r As Integer = Math.Max(_r1, 0) To lastRow
                For c As Integer = Math.Max(_c1, 0) To lastCol
                    list.Add(_grid.GetCell(r, c, True))
                Next
            Next
            Return list
        End Function
    End Class

    ''' <summary>What one cell holds.</summary>
    Friend Class CellData
        Public Value As Object
        Public UserData As Object
        Public Style As CellStyle
    End Class

End Namespace
