''' <summary>
''' Attribute that attaches a color, built from RGB components or given as a Color, to code.
''' </summary>
Public Class CouleurAttribute
    Inherits Attribute

    'Constructeur
    Sub New(p_Rouge As Integer, p_Vert As Integer, p_Bleu As Integer)
        ' Alpha is set to 255; any component outside 0 to 255 throws ArgumentException.
        Me._Couleur = Drawing.Color.FromArgb(p_Rouge, p_Vert, p_Bleu)
    End Sub

    Sub New(p_Couleur As Drawing.Color)
        Me._Couleur = p_Couleur
    End Sub

    'Retourner la Couleur
    Private _Couleur As Drawing.Color
    Public Property Couleur() As Drawing.Color
        Get
            Return Me._Couleur
        End Get
        Set(ByVal Value As Drawing.Color)
            Me._Couleur = Value
        End Set
    End Property
End Class
