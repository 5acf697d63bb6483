''' <summary>
''' Attribute holding a short description text, readable and writable through one property.
''' </summary>
Public Class DescriptionCourteAttribute
    Inherits Attribute

    Private _DescriptionCourte As String

    'Constructeur
    Sub New(p_DescriptionCourte)
        ' The untyped parameter arrives as Object; this assignment converts it to String.
        Me._DescriptionCourte = p_DescriptionCourte
    End Sub

    'Retourner la description courte
    Public Property DescriptionCourte() As String
        Get
            Return Me._DescriptionCourte
        End Get
        Set(ByVal Value As String)
            Me._DescriptionCourte = Value
        End Set
    End Property
End Class
