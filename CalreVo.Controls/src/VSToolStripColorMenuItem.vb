' Paints a menu entry as a colour swatch followed by its text, with a blue frame when checked. The
' display style is set to None so the base paint adds no text or image of its own, and OnPaint
' draws everything. IsDefaultItem and IsCustomItem are plain flags; in the code shown, only
' IsCustomItem changes the drawing, where a custom entry whose colour is white gets no swatch.
Imports System.Drawing
Imports System.Windows.Forms

Public Class VSToolStripColorMenuItem : Inherits ToolStripMenuItem
    Private _ItemColor As Color
    Private _Format As StringFormat
    Private _IsDefaultItem As Boolean
    Private _IsCustomItem As Boolean
    Public Sub New(ByVal p_Color As Color)
        _ItemColor = p_Color
        Me.DisplayStyle = ToolStripItemDisplayStyle.None
        _Format = New StringFormat 'Permet d'afficher le texte (On doit être obligé de libérer)
        With _Format
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
        _IsDefaultItem = False
        _IsCustomItem = False
    End Sub
#Region " Propriétés "
    ''' <summary>Couleur de l'item.</summary>
    Public ReadOnly Property ItemColor() As Color
        Get
            Return _ItemColor
        End Get
    End Property
    Public Property IsDefaultItem() As Boolean
        Get
            Return _IsDefaultItem
        End Get
        Set(ByVal value As Boolean)
            _IsDefaultItem = value
        End Set
    End Property
    Public Property IsCustomItem() As Boolean
        Get
            Return _IsCustomItem
        End Get
        Set(ByVal value As Boolean)
            _IsCustomItem = value
        End Set
    End Property
#End Region
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
        ' On dessine la couleur de l'item 
        If Not _IsCustomItem OrElse _ItemColor <> Color.White Then
            Using customColorBrush As New SolidBrush(_ItemColor)
                pe.Graphics.FillRectangle(customColorBrush, New Rectangle(2, 2, 19, 19))
            End Using
        End If

        Dim r As Rectangle = Nothing
        ' The text starts at 26 pixels, clear of the 19-pixel swatch drawn at 2, and spans the
        ' rest of the width on one line using the font height.
        r.X = 26
        r.Y = (Me.Height - Me.Font.Height) \ 2
        r.Width = Me.Width - r.X
        r.Height = Me.Font.Height
        Using br As New SolidBrush(Me.ForeColor)
            pe.Graphics.DrawString(Me.Text, Me.Font, br, r, _Format)
        End Using

        If Me.Checked Then
            Dim border As Rectangle = Nothing
            border.X = 1
            border.Y = 1
            ' Inset one pixel on each side so the one-pixel pen stays inside the item.
            border.Width = Me.Width - 2
            border.Height = Me.Height - 2
            Using bpen As New Pen(Color.Blue, 1)
                pe.Graphics.DrawRectangle(bpen, border)
            End Using
        End If
    End Sub
End Class
