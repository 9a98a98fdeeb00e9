' Stands in for ComponentOne's C1FlexGrid: the enumerations, event arguments and hit-test result
' that MSP Doctor's forms use.
Option Strict On

Namespace C1.Win.C1FlexGrid

    Public Enum SelectionModeEnum
        [Default] = 0
        Cell
        CellRange
        Row
        RowRange
        Column
        ColumnRange
        ListBox
    End Enum

    Public Enum ShowButtonsEnum
        WhenEditing = 0
        Always
        Never
    End Enum

    Public Enum AllowDraggingEnum
        None = 0
        Columns
        Rows
        Both
    End Enum

    Public Enum AllowFreezingEnum
        None = 0
        Columns
        Rows
        Both
    End Enum

    Public Enum AllowMergingEnum
        None = 0
        Free
        RestrictRows
        RestrictCols
        RestrictAll
        FixedOnly
        Spill
    End Enum

    Public Enum AllowSortingEnum
        None = 0
        SingleColumn
        MultiColumn
    End Enum

    Public Enum TextAlignEnum
        LeftTop = 0
        LeftCenter
        LeftBottom
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
        RightBottom
        GeneralTop
        GeneralCenter
        GeneralBottom
    End Enum

    Public Enum ImageAlignEnum
        LeftTop = 0
        LeftCenter
        LeftBottom
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
        RightBottom
    End Enum

    ''' <summary>What Clear removes from the cells.</summary>
    <Flags()>
    Public Enum ClearFlags
        Content = 1
        Style = 2
        UserData = 4
        All = Content Or Style Or UserData
    End Enum

    Public Class RowColEventArgs
        Inherits EventArgs

        Private ReadOnly _row As Integer
        Private ReadOnly _col As Integer

        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            _row = row
            _col = col
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Col() As Integer
            Get
                Return _col
            End Get
        End Property
    End Class

    Public Delegate Sub RowColEventHandler(ByVal sender As Object, ByVal e As RowColEventArgs)

    ''' <summary>The cell at a point of the grid; Row and Col are -1 where there is no cell.</summary>
    Public Class HitTestInfo
        ''' <summary>
        ''' Only Row and Col are kept in this stub, while C1FlexGrid's own HitTestInfo also reports
        ''' the Type of area hit (such as a cell or a column header).
        ''' </summary>
        Private ReadOnly _row As Integer
        Private ReadOnly _col As Integer

        Friend Sub New(ByVal row As Integer, ByVal col As Integer)
            _row = row
            _col = col
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Col() As Integer
            Get
                Return _col
            End Get
        End Property
    End Class

End Namespace
