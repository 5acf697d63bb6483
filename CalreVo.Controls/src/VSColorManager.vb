''' <summary>
''' Draws the highlight of a pressed button and images in their disabled look.
''' </summary>
Public Class VSColorManager

    Public Enum HighlightMode
        Pushed
    End Enum

    Public Sub DrawButtonHighlight(ByVal g As Graphics, ByVal p_Bounds As Rectangle, ByVal p_Selected As Boolean, ByVal p_Mode As HighlightMode)
        g.FillRectangle(SystemBrushes.ControlDark, p_Bounds)
        ControlPaint.DrawBorder3D(g, p_Bounds, Border3DStyle.SunkenOuter)
    End Sub

    Public Sub DrawImageDisabled(ByVal g As Graphics, ByVal p_Image As Image, ByVal p_Bounds As Rectangle, ByVal p_BackColor As Color)
        ControlPaint.DrawImageDisabled(g, p_Image, p_Bounds.X, p_Bounds.Y, p_BackColor)
    End Sub

End Class
