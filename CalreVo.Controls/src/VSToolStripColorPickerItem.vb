Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' A fixed 24x24 swatch whose paint only fills its colour, inset 2 pixels on every side; at 24x24
''' that is a 20x20 square at (2,2). AutoSize is turned off so the set size holds.
''' </summary>
Public Class VSToolStripColorPickerItem
    Inherits ToolStripMenuItem
    Private _ItemColor As Color
    Public Property ItemColor() As Color
        Get
            Return _ItemColor
        End Get
        Set(ByVal value As Color)
            _ItemColor = value
        End Set
    End Property
    Public Sub New(ByVal p_color As Color)
        ItemColor = p_color
        Me.Width = 24
        Me.Height = 24
        Me.AutoSize = False
        Me.DisplayStyle = ToolStripItemDisplayStyle.None
    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        Using brush As New SolidBrush(_ItemColor)
            pe.Graphics.FillRectangle(brush, New Rectangle(2, 2, Width - 4, Height - 4))
        End Using
    End Sub

End Class
