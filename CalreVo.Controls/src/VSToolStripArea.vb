' Draws one of the two clickable zones of a split menu item: a text box followed by an image
' square on the right edge of the size it is given. Draw recomputes the text, image and outer
' rectangles on every paint from the parent's shared maximum text size, so sibling zones line up
' with equal widths. The outer rectangle it stores is read back by the parent for mouse
' hit-testing. The highlight depends on the parent's Checked state and on which index the parent
' holds as selected or default.
Imports System.Drawing

Public Class VSToolStripArea
    Private _Parent As VSToolStripAreaMenuItem
    Private _Index As Integer
    Private _Text As String
    Private _Image As Image
    Private _Bounds As Rectangle
    Private _TextBounds As Rectangle
    Private _ImageBounds As Rectangle
    Private _Font As Font
    ''' <summary>
    ''' Centred vertically and trimmed with an ellipsis when the text is wider than the measured
    ''' maximum.
    ''' </summary>
    Private _Format As StringFormat 'Permet d'afficher le texte (On doit être obligé de libérer)
    Public Sub New(ByVal p_Parent As VSToolStripAreaMenuItem, ByVal p_Index As Integer)
        _Parent = p_Parent
        _Index = p_Index
        _Text = ""
        ' Starts with the parent's font; the parent measures text with its own Font, so a
        ' different font here can disagree with the shared sizes.
        _Font = p_Parent.Font
        _Format = New StringFormat
        _Format.LineAlignment = StringAlignment.Center
        _Format.Trimming = StringTrimming.EllipsisCharacter
    End Sub
#Region " Propriétés "
    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal value As Image)
            _Image = value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property
    Public Property Bounds() As Rectangle
        Get
            Return _Bounds
        End Get
        Set(ByVal value As Rectangle)
            _Bounds = value
        End Set
    End Property
    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal value As Font)
            _Font = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Each zone is right-aligned in p_ItemSize. For example, at 200x22 with no image and a max
    ''' text size of 50x14, the image square is 20x20 at X 176, the text box is at X 119 with width
    ''' 54, and Bounds is X 117 with width 81 and height 20.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal p_ItemSize As Size)
        Dim l_ImageSize As Size
        ' Without an image, a square two pixels shorter than the item is reserved and later
        ' outlined as a placeholder.
        If _Image Is Nothing Then
            l_ImageSize = New Size(p_ItemSize.Height - 2, p_ItemSize.Height - 2)
        Else
            l_ImageSize = Me._Image.Size
        End If

        _ImageBounds.X = p_ItemSize.Width - l_ImageSize.Width - 4
        _ImageBounds.Y = (p_ItemSize.Height - l_ImageSize.Height) \ 2
        _ImageBounds.Width = l_ImageSize.Width
        _ImageBounds.Height = l_ImageSize.Height
        ' Seven pixels separate the text box from the image; the box is 4 pixels wider than the
        ' measured text.
        _TextBounds.X = _ImageBounds.X - Me._Parent.MaxTextWidth - 7
        _TextBounds.Y = (p_ItemSize.Height - Me._Parent.MaxTextHeight) \ 2
        _TextBounds.Width = Me._Parent.MaxTextWidth + 4
        _TextBounds.Height = Me._Parent.MaxTextHeight
        _Bounds.X = _TextBounds.X - 2
        _Bounds.Y = 0
        _Bounds.Width = p_ItemSize.Width - _Bounds.X - 2
        _Bounds.Height = p_ItemSize.Height - 2
        ' When checked, only the zone at AreaIndex is filled and outlined in black. Otherwise only
        ' the zone at DefaultIndex gets a fill, and every zone keeps a light grey outline.
        If Me._Parent.Checked Then
            If Me._Index = Me._Parent.AreaIndex Then
                Using b As New SolidBrush(Color.FromArgb(255, 192, 111))
                    g.FillRectangle(b, Me._Bounds)
                End Using

                Using p As New Pen(Color.Black, 1)
                    g.DrawRectangle(p, Me._Bounds)
                End Using
            Else
                Using p As New Pen(Color.LightGray, 1)
                    g.DrawRectangle(p, Me._Bounds)
                End Using
            End If
        Else
            If Me._Index = Me._Parent.DefaultIndex Then
                Using b As New SolidBrush(Color.Bisque)
                    g.FillRectangle(b, Me._Bounds)
                End Using
            End If
            Using p As New Pen(Color.LightGray, 1)
                g.DrawRectangle(p, Me._Bounds)
            End Using
        End If
        Using b As New SolidBrush(Color.Black)
            g.DrawString(Me._Text, Me._Font, b, Me._TextBounds, Me._Format)
        End Using

        If Me._Image Is Nothing Then
            Using p As New Pen(Color.Black, 1)
                g.DrawRectangle(p, Me._ImageBounds)
            End Using
        Else
            g.DrawImage(Me._Image, Me._ImageBounds)
        End If
    End Sub
End Class
