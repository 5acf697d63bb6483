''' <summary>
''' The DataGrid that VSDataGridTextBoxColumn styles belong to.
''' </summary>
Public Class VSDataGrid
    Inherits DataGrid
End Class

''' <summary>
''' Passed to CellFormat handlers before a cell is painted or printed. Handlers may change the
''' brushes, font, text, image, border and visibility of that one cell.
''' </summary>
Public Class VSFormatCellEventArgs
    Inherits EventArgs

    Public ReadOnly Row As Integer
    Public ReadOnly RowState As eDataGridRowState
    Public TextFont As Font
    Public BackBrush As Brush
    Public ForeBrush As Brush
    Public NewText As String = String.Empty
    Public ValueVisible As Boolean = True
    Public Centered As Boolean = False
    Public ShowBorder As Boolean = False
    Public BorderPen As Pen = Nothing
    ''' <summary>
    ''' DBNull until a handler gives the index of an image of the column's ImageList.
    ''' </summary>
    Public ImageIndex As Object = DBNull.Value

    Public Sub New(ByVal p_Grid As VSDataGrid, ByVal p_Table As Integer, ByVal p_Column As Integer, ByVal p_Row As Integer, ByVal p_Font As Font, ByVal p_BackBrush As Brush, ByVal p_ForeBrush As Brush)
        Row = p_Row
        TextFont = p_Font
        BackBrush = p_BackBrush
        ForeBrush = p_ForeBrush
        If p_Grid IsNot Nothing Then
            If p_Grid.CurrentRowIndex = p_Row Then
                RowState = eDataGridRowState.Current
            Else
                ' Mono's grid throws for a row it has not laid out yet, as when printing.
                Try
                    If p_Grid.IsSelected(p_Row) Then RowState = eDataGridRowState.Selected
                Catch ex As IndexOutOfRangeException
                End Try
            End If
        End If
    End Sub
End Class

''' <summary>
''' Raised when a column's left edge moves.
''' </summary>
Public Class VSGridColumnMovedEventArgs
    Inherits EventArgs

    Public ReadOnly OldIndex As Integer
    Public ReadOnly NewIndex As Integer
    Public ReadOnly Left As Integer

    Public Sub New(ByVal p_OldIndex As Integer, ByVal p_NewIndex As Integer, ByVal p_Left As Integer)
        OldIndex = p_OldIndex
        NewIndex = p_NewIndex
        Left = p_Left
    End Sub
End Class
