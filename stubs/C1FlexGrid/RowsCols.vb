' Stands in for ComponentOne's C1FlexGrid: rows, columns and their collections. A row keeps its
' own cells, so inserting or removing rows moves or drops their values, styles and user data.
Option Strict On

Namespace C1.Win.C1FlexGrid

    ''' <summary>What a row and a column share: their grid, their position and cell merging.</summary>
    Public MustInherit Class RowCol
        Friend Owner As C1FlexGrid
        Friend IndexValue As Integer
        Private _allowMerging As Boolean

        Friend Sub New(ByVal owner As C1FlexGrid)
            Me.Owner = owner
        End Sub

        ''' <summary>Position in the grid, fixed rows or columns included (-1 once removed).</summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return IndexValue
            End Get
        End Property

        Public Property AllowMerging() As Boolean
            Get
                Return _allowMerging
            End Get
            Set(ByVal value As Boolean)
                _allowMerging = value
                If Owner IsNot Nothing Then Owner.RefreshCells()
            End Set
        End Property
    End Class

    ''' <summary>The grid's rows or columns: how many, how many of them are fixed headers, and each by position.</summary>
    Public MustInherit Class RowColCollection(Of T As RowCol)
        Protected ReadOnly _owner As C1FlexGrid
        Friend ReadOnly List As New List(Of T)
        Private ReadOnly _kind As String
        Private _fixed As Integer = 1

        Friend Sub New(ByVal owner As C1FlexGrid, ByVal kind As String)
            _owner = owner
            _kind = kind
        End Sub

        Friend MustOverride Function NewItem() As T

        ''' <summary>After the count changed, before the layout is redone.</summary>
        Friend Overridable Sub Resized(ByVal count As Integer)
        End Sub

        ''' <summary>Number of rows or columns, fixed ones included. Growing appends empty ones; shrinking removes them (and their cells) from the end.</summary>
        Public Property Count() As Integer
            Get
                Return List.Count
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                While List.Count > value
                    Dim item As T = List(List.Count - 1)
                    item.Owner = Nothing
                    item.IndexValue = -1
                    List.RemoveAt(List.Count - 1)
                End While
                While List.Count < value
                    Dim item As T = NewItem()
                    item.IndexValue = List.Count
                    List.Add(item)
                End While
                Resized(value)
                _owner.RefreshLayout()
            End Set
        End Property

        ''' <summary>Number of header rows at the top or header columns at the left.</summary>
        Public Property Fixed() As Integer
            Get
                Return _fixed
            End Get
            Set(ByVal value As Integer)
                _fixed = Math.Max(value, 0)
                If Count < _fixed Then Count = _fixed
                _owner.RefreshLayout()
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                If index < 0 OrElse index >= List.Count Then
                    Throw New ArgumentOutOfRangeException("index", index, _kind & " index out of range.")
                End If
                Return List(index)
            End Get
        End Property
    End Class

    Public Class Row
        Inherits RowCol
        Friend Cells As CellData()
        Private _visible As Boolean = True

        Friend Sub New(ByVal owner As C1FlexGrid, ByVal colCount As Integer)
            MyBase.New(owner)
            ReDim Cells(Math.Max(colCount, 0) - 1)
        End Sub

        ''' <summary>Hidden rows are not painted and take no space.</summary>
        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                If _visible = value Then Return
                _visible = value
                If Owner IsNot Nothing Then Owner.RefreshLayout()
            End Set
        End Property

        ''' <summary>The cell of this row in column col.</summary>
        Default Public Property Item(ByVal col As Integer) As Object
            Get
                CheckCol(col)
                Dim cell As CellData = Cells(col)
                If cell Is Nothing Then Return Nothing
                Return cell.Value
            End Get
            Set(ByVal value As Object)
                CheckCol(col)
                If Owner IsNot Nothing AndAlso IndexValue >= Owner.Rows.Fixed Then
                    value = Owner.Cols(col).Coerce(value)
                End If
                If Cells(col) Is Nothing Then
                    If value Is Nothing Then Return
                    Cells(col) = New CellData
                End If
                Cells(col).Value = value
                If Owner IsNot Nothing Then Owner.RefreshCells()
            End Set
        End Property

        Friend Function GetCell(ByVal col As Integer, ByVal create As Boolean) As CellData
            If col < 0 OrElse col >= Cells.Length Then Return Nothing
            If Cells(col) Is Nothing AndAlso create Then Cells(col) = New CellData
            Return Cells(col)
        End Function

        Friend Sub Resize(ByVal colCount As Integer)
            ReDim Preserve Cells(Math.Max(colCount, 0) - 1)
        End Sub

        Private Sub CheckCol(ByVal col As Integer)
            If col < 0 OrElse col >= Cells.Length Then
                Throw New ArgumentOutOfRangeException("col", col, "Column index out of range.")
            End If
        End Sub
    End Class

    Public Class RowCollection
        Inherits RowColCollection(Of Row)
        Private _defaultSize As Integer = 17

        Friend Sub New(ByVal owner As C1FlexGrid)
            MyBase.New(owner, "Row")
        End Sub

        Friend Overrides Function NewItem() As Row
            Return New Row(_owner, _owner.Cols.Count)
        End Function

        ''' <summary>Height of every row in pixels.</summary>
        Public Property DefaultSize() As Integer
            Get
                Return _defaultSize
            End Get
            Set(ByVal value As Integer)
                _defaultSize = Math.Max(value, 1)
                _owner.RefreshLayout()
            End Set
        End Property

        ''' <summary>
        ''' Friend in this stub, so code outside this assembly cannot call it; in C1FlexGrid,
        ''' Rows.Insert(index) is public and returns the new Row.
        ''' </summary>
        Friend Function Insert(ByVal index As Integer) As Row
            If index < 0 OrElse index > List.Count Then
                Throw New ArgumentOutOfRangeException("index", index, "Row index out of range.")
            End If
            Dim r As New Row(_owner, _owner.Cols.Count)
            List.Insert(index, r)
            For i As Integer = index To List.Count - 1
                List(i).IndexValue = i
            Next
            _owner.RefreshLayout()
            Return r
        End Function
    End Class

    Public Class Column
        Inherits RowCol
        Private _name As String = ""
        Private _width As Integer = -1
        Private _dataType As Type
        Private _imageAlign As ImageAlignEnum = ImageAlignEnum.LeftCenter
        Private _allowEditing As Boolean = True
        Private _textAlign As TextAlignEnum = TextAlignEnum.LeftCenter
        Private _textAlignFixed As TextAlignEnum = TextAlignEnum.LeftCenter
        Private _style As CellStyle

        Friend Sub New(ByVal owner As C1FlexGrid)
            MyBase.New(owner)
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                _name = value
            End Set
        End Property

        ''' <summary>Width in pixels; 0 hides the column, a negative value restores the default width.</summary>
        Public Property Width() As Integer
            Get
                If _width < 0 Then Return C1FlexGrid.DefaultColumnWidth
                Return _width
            End Get
            Set(ByVal value As Integer)
                _width = Math.Max(value, -1)
                If Owner IsNot Nothing Then Owner.RefreshLayout()
            End Set
        End Property

        ''' <summary>Boolean columns show check boxes; values written to them are converted.</summary>
        Public Property DataType() As Type
            Get
                Return _dataType
            End Get
            Set(ByVal value As Type)
                _dataType = value
                If Owner IsNot Nothing Then Owner.RefreshCells()
            End Set
        End Property

        Public Property ImageAlign() As ImageAlignEnum
            Get
                Return _imageAlign
            End Get
            Set(ByVal value As ImageAlignEnum)
                _imageAlign = value
                If Owner IsNot Nothing Then Owner.RefreshCells()
            End Set
        End Property

        Public Property AllowEditing() As Boolean
            Get
                Return _allowEditing
            End Get
            Set(ByVal value As Boolean)
                _allowEditing = value
            End Set
        End Property

        Public Property TextAlign() As TextAlignEnum
            Get
                Return _textAlign
            End Get
            Set(ByVal value As TextAlignEnum)
                _textAlign = value
            End Set
        End Property

        Public Property TextAlignFixed() As TextAlignEnum
            Get
                Return _textAlignFixed
            End Get
            Set(ByVal value As TextAlignEnum)
                _textAlignFixed = value
            End Set
        End Property

        ''' <summary>Style of the column's scrollable cells.</summary>
        Public ReadOnly Property Style() As CellStyle
            Get
                If _style Is Nothing Then _style = New CellStyle(Owner, _name)
                Return _style
            End Get
        End Property

        Friend ReadOnly Property StyleIfSet() As CellStyle
            Get
                Return _style
            End Get
        End Property

        Friend ReadOnly Property IsBoolean() As Boolean
            Get
                Return _dataType Is GetType(Boolean)
            End Get
        End Property

        ''' <summary>Converts a value to the column's DataType where that can be done.</summary>
        Friend Function Coerce(ByVal value As Object) As Object
            If _dataType Is Nothing OrElse value Is Nothing OrElse _dataType.IsInstanceOfType(value) Then Return value
            If Not GetType(IConvertible).IsAssignableFrom(_dataType) OrElse Not TypeOf value Is IConvertible Then Return value
            Try
                Return Convert.ChangeType(value, _dataType, Globalization.CultureInfo.CurrentCulture)
            Catch ex As Exception
                Return value
            End Try
        End Function
    End Class

    Public Class ColumnCollection
        Inherits RowColCollection(Of Column)

        Friend Sub New(ByVal owner As C1FlexGrid)
            MyBase.New(owner, "Column")
        End Sub

        Friend Overrides Function NewItem() As Column
            Return New Column(_owner)
        End Function

        ''' <summary>Each row keeps a cell for each column.</summary>
        Friend Overrides Sub Resized(ByVal count As Integer)
            For Each r As Row In _owner.Rows.List
                r.Resize(count)
            Next
        End Sub

        ''' <summary>The column with that Name (case-insensitive).</summary>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Column
            Get
                Dim i As Integer = IndexOf(name)
                If i < 0 Then Throw New ArgumentException("No column named '" & name & "'.", "name")
                Return List(i)
            End Get
        End Property

        Friend Function IndexOf(ByVal name As String) As Integer
            If name Is Nothing Then Return -1
            For i As Integer = 0 To List.Count - 1
                If String.Equals(List(i).Name, name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
    End Class

End Namespace
