''' <summary>
''' One server or server\instance; Serveur_Instance is its key in claCollectionSQLSERVER and must be
''' unique there.
''' </summary>
Public Class claInstanceSQLSERVER
    Implements IComparable

    Private _strServeur As String
    Private _strInstance As String
    Private _blnCluster As Boolean
    Private _strVersion As String
    Private _Id As Integer

    'Constructeur Par défaut
    Sub New()
        ' Empty strings rather than Nothing, so Serveur_Instance and comparisons work before any
        ' name is set.
        _strServeur = String.Empty
        _strInstance = String.Empty
        _blnCluster = False
        _strVersion = String.Empty
        _Id = 0
    End Sub

    'Retourne ou définie le nom du serveur
    Public Property NomServeur As String
        Get
            NomServeur = _strServeur
        End Get
        Set(ByVal value As String)
            _strServeur = value
        End Set
    End Property

    'Retourne ou définie le nom de l'instance
    Public Property NomInstance As String
        Get
            NomInstance = _strInstance
        End Get
        Set(ByVal value As String)
            _strInstance = value
        End Set
    End Property

    'Spécifier ou retourner le numéro de version de l'instance
    Public Property NumeroVersion As String
        Get
            NumeroVersion = _strVersion
        End Get
        Set(ByVal value As String)
            _strVersion = value
        End Set
    End Property

    'Spécifie ou retourne si son estun cluster
    Public Property EstCluster As Boolean
        Get
            EstCluster = _blnCluster
        End Get
        Set(ByVal value As Boolean)
            _blnCluster = value
        End Set
    End Property

    'Retourne le nom de l'instance et du serveur dans le bon format
    Public ReadOnly Property Serveur_Instance As String
        Get
            ' "SRV1" with "SQLEXPRESS" gives "SRV1\SQLEXPRESS"; an empty instance name (default
            ' instance) gives just "SRV1".
            If _strInstance <> String.Empty Then
                Serveur_Instance = _strServeur & "\" & _strInstance
            Else
                Serveur_Instance = _strServeur
            End If
        End Get
    End Property

    'Spécifier ou retourner l'id de la serveur/instance
    Public Property Id As Integer
        Get
            Id = _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    'Effectue la comparaison entre 2 instances
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf (obj) Is claInstanceSQLSERVER Then
            ' Orders by the combined name, the same text used as the collection key.
            Return Me.Serveur_Instance.CompareTo(CType(obj, claInstanceSQLSERVER).Serveur_Instance)
        End If
    End Function
End Class
