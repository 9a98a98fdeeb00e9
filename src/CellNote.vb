''' <summary>
''' A note on a grid cell: the text shown when the mouse rests on the cell. Scan keeps it in the
''' cell range's UserData; CellNoteManager shows it.
''' </summary>
Public Class CellNote
    Private noteText As String

    Public Sub New(ByVal text As Object)
        noteText = CStr(IIf(IsNothing(text), "", text))
    End Sub

    Public ReadOnly Property Text() As String
        Get
            Return noteText
        End Get
    End Property
End Class
