Imports System.ComponentModel

''' <summary>
''' Pairs the text shown in a combo box with a value of any type.
''' </summary>
Public Class cboItem

    'On défini le membre privé qui gardera l'élément affichage dans la combo box
    Private _strAffichage As String

    'On défini le membre privé qui recevra la valeur associée à l'élément affichage
    Private _oValeur As Object

    'On déclare les propriétés
    <Bindable(True, BindingDirection.TwoWay)>
    Public Property Affichage() As String
        Get
            Return _strAffichage
        End Get
        Set(ByVal PropriéteValeur As String)
            _strAffichage = PropriéteValeur
        End Set
    End Property

    <Bindable(True, BindingDirection.TwoWay)>
    Public Property Valeur() As Object
        Get
            Return _oValeur
        End Get
        Set(ByVal PropriéteValeur As Object)
            _oValeur = PropriéteValeur
        End Set
    End Property

    'Constructeurs
    Sub New(ByVal sAffichage As String, ByVal sValeur As Object)
        Me.Affichage = sAffichage
        Me.Valeur = sValeur
    End Sub

    ''' <summary>
    ''' A ComboBox without a DisplayMember shows ToString, so Affichage is the text the user sees.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Affichage
    End Function
End Class
