''' <summary>
''' Attribute holding a visibility value as text, readable and writable through one property.
''' </summary>
Public Class VisibiliteAttribute
    Inherits Attribute

    Private _Visibilite As String

    'Constructeur
    Sub New(p_Visibilite)
        ' The untyped parameter is Object and is converted to String here.
        Me._Visibilite = p_Visibilite
    End Sub

    'Retourner la visibilité de la propriété
    Public Property Visibilite() As String
        Get
            Return Me._Visibilite
        End Get
        Set(ByVal Value As String)
            Me._Visibilite = Value
        End Set
    End Property
End Class
