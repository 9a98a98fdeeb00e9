''' <summary>
''' Shows the CellNote of the grid cell under the mouse as a tooltip.
''' </summary>
Public Class CellNoteManager
    Private WithEvents grid As C1.Win.C1FlexGrid.C1FlexGrid
    Private tip As New ToolTip
    Private lastRow As Integer = -1
    Private lastCol As Integer = -1

    Public Sub New(ByVal flexGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        grid = flexGrid
    End Sub

    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grid.MouseMove
        ' The tooltip changes only when the mouse enters another cell.
        If grid.MouseRow = lastRow And grid.MouseCol = lastCol Then Exit Sub
        lastRow = grid.MouseRow
        lastCol = grid.MouseCol
        Dim note As CellNote = Nothing
        If lastRow >= 0 And lastCol >= 0 Then note = TryCast(grid.GetCellRange(lastRow, lastCol).UserData, CellNote)
        tip.SetToolTip(grid, If(note Is Nothing, "", note.Text))
    End Sub
End Class
