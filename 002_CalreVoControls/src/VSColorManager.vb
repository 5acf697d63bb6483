''' <summary>
''' Draws the highlight of a pressed or hovered button and images in their disabled look.
''' </summary>
Public Class VSColorManager

    Public Enum HighlightMode
        Hot
        Pushed
    End Enum

    Public Sub DrawButtonHighlight(ByVal g As Graphics, ByVal p_Bounds As Rectangle, ByVal p_Selected As Boolean, ByVal p_Mode As HighlightMode)
        Dim l_Color As Color = If(p_Mode = HighlightMode.Pushed OrElse p_Selected, SystemColors.ControlDark, SystemColors.ControlLight)
        Using l_Brush As New SolidBrush(l_Color)
            g.FillRectangle(l_Brush, p_Bounds)
        End Using
        ControlPaint.DrawBorder3D(g, p_Bounds, If(p_Mode = HighlightMode.Pushed, Border3DStyle.SunkenOuter, Border3DStyle.RaisedInner))
    End Sub

    Public Sub DrawImageDisabled(ByVal g As Graphics, ByVal p_Image As Image, ByVal p_Bounds As Rectangle, ByVal p_BackColor As Color)
        ControlPaint.DrawImageDisabled(g, p_Image, p_Bounds.X, p_Bounds.Y, p_BackColor)
    End Sub

End Class
