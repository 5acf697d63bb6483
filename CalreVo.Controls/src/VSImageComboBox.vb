''' <summary>
''' Owner-drawn combo inside VSComboBox. Each item may show the image of its index in ImageList,
''' and the item whose value is 0 may show Item0Text in Item0ForeColor instead of its own text.
''' </summary>
Public Class VSImageComboBox
    Inherits ComboBox

    Private _ImageList As ImageList
    Private _ImageItemVisible As Boolean = False
    Private _Item0Text As String = ""
    Private _Item0ForeColor As Color = Color.Blue

    ''' <summary>
    ''' OwnerDrawFixed makes the combo call OnDrawItem for every item, each with the same fixed item
    ''' height in its bounds.
    ''' </summary>
    Public Sub New()
        DrawMode = DrawMode.OwnerDrawFixed
    End Sub

    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal value As ImageList)
            _ImageList = value
            Invalidate()
        End Set
    End Property

    Public Property ImageItemVisible() As Boolean
        Get
            Return _ImageItemVisible
        End Get
        Set(ByVal value As Boolean)
            _ImageItemVisible = value
            Invalidate()
        End Set
    End Property

    Public Property Item0Text() As String
        Get
            Return _Item0Text
        End Get
        Set(ByVal value As String)
            _Item0Text = value
        End Set
    End Property

    Public Property Item0ForeColor() As Color
        Get
            Return _Item0ForeColor
        End Get
        Set(ByVal value As Color)
            _Item0ForeColor = value
        End Set
    End Property

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        ' The background is drawn before this check, so an index of -1 (the closed combo with no
        ' selection) still clears the area.
        If e.Index < 0 OrElse e.Index >= Items.Count Then Exit Sub
        Dim l_Item As Object = Items(e.Index)
        Dim l_Text As String = GetItemText(l_Item)
        Dim l_ForeColor As Color = e.ForeColor
        Dim l_Bounds As Rectangle = e.Bounds

        ' FilterItemOnProperty reads the ValueMember property of the item, and CStr turns it into
        ' text, so both an integer 0 and the string "0" match. An empty Item0Text or ValueMember
        ' turns the replacement off.
        If _Item0Text.Length > 0 AndAlso ValueMember.Length > 0 AndAlso CStr(FilterItemOnProperty(l_Item, ValueMember)) = "0" Then
            l_Text = _Item0Text
            ' A selected item keeps e.ForeColor, so the replacement text stays readable on the
            ' highlight.
            If (e.State And DrawItemState.Selected) = 0 Then l_ForeColor = _Item0ForeColor
        End If

        If _ImageItemVisible AndAlso _ImageList IsNot Nothing Then
            ' Images pair with items by index, so an item past the last image gets no picture but
            ' its text is still shifted.
            If e.Index < _ImageList.Images.Count Then
                e.Graphics.DrawImage(_ImageList.Images(e.Index), l_Bounds.X, l_Bounds.Y, _ImageList.ImageSize.Width, Math.Min(_ImageList.ImageSize.Height, l_Bounds.Height))
            End If
            ' The shift happens even without an image, which keeps every text in one column. With
            ' images 16 wide and item bounds X 0, width 120, the text starts at X 18 with width
            ' 102.
            l_Bounds.X += _ImageList.ImageSize.Width + 2
            l_Bounds.Width -= _ImageList.ImageSize.Width + 2
        End If

        TextRenderer.DrawText(e.Graphics, l_Text, e.Font, l_Bounds, l_ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        e.DrawFocusRectangle()
    End Sub

End Class
