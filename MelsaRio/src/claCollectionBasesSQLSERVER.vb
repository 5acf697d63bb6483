''' <summary>
''' Builds the list of one application's databases on a SQL Server instance. The constructor
''' connects to the instance's master database with a login chosen for that application. It reads
''' every database name from the server's schema and keeps only the names matching that
''' application's pattern. The kept names go into a SortedList keyed by claKeyBaseSQLSERVER, whose
''' CompareTo orders names by text prefix and then by numeric part. ListeBases exposes them in that
''' order.
''' </summary>
Public Class claCollectionBasesSQLSERVER
    ''' <summary>
    ''' Ordered by claKeyBaseSQLSERVER.CompareTo, so reflexclient2 comes before reflexclient10. Two
    ''' names with the same prefix and number, such as reflexclient01 and reflexclient1, compare
    ''' equal, and Add then throws on the second one.
    ''' </summary>
    Private _ListeBases As SortedList(Of claKeyBaseSQLSERVER, claBaseSQLSERVER)
    Private _strUser As String
    Private _strPwd As String
    Private _eLogiciel As Enumerations.e_Logiciels
    Private _InstanceServeur As claInstanceSQLSERVER

    Public Sub New(ByVal p_instanceServeur As claInstanceSQLSERVER, ByVal p_Logiciel As Enumerations.e_Logiciels)
        _eLogiciel = p_Logiciel
        _InstanceServeur = p_instanceServeur
        _ListeBases = New SortedList(Of claKeyBaseSQLSERVER, claBaseSQLSERVER)
        ' The list is filled only here, once per instance.
        f_GetListeBases()
    End Sub

    Public ReadOnly Property ListeBases As List(Of claBaseSQLSERVER)
        Get
            ' A new List is built on each call, in key order, so adding to or removing from it
            ' leaves the collection unchanged, though its elements are the same base objects.
            Dim _list As New List(Of claBaseSQLSERVER)
            For Each _base As claBaseSQLSERVER In _ListeBases.Values
                _list.Add(_base)
            Next
            Return _list
        End Get
    End Property

    Private Sub f_GetListeBases()
        Dim _myTable As DataTable

        Dim _myConnect As New System.Data.SqlClient.SqlConnection(f_GetConnectionString)
        ' Any exception raised while opening or filling is caught and ignored, so a failed
        ' connection leaves the collection empty and a failure mid-loop leaves only the bases
        ' added so far.
        Try
            _myConnect.Open()
            ' The Databases schema collection gives one row per database, with its name in the
            ' database_name column read below.
            _myTable = _myConnect.GetSchema(SqlClient.SqlClientMetaDataCollectionNames.Databases)
            _ListeBases.Clear()
            f_GetListeBaseLogiciel(_myTable)
        Catch _ex As SqlClient.SqlException
        Catch _exe As Exception

        Finally
            ' Runs whether or not an exception occurred, so the connection is released in every
            ' case.
            _myConnect.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Picks the SQL Server login for the chosen application, with its password from the program's
    ''' appSettings. ReflexClient and ReflexClient26 use different logins even though they share
    ''' one name pattern.
    ''' </summary>
    Private Function f_GetConnectionString() As String
        Select Case _eLogiciel
            Case Enumerations.e_Logiciels.Prosper
                'Prosper : 
                _strUser = "PROSPER"
                _strPwd = System.Configuration.ConfigurationManager.AppSettings("PROSPER_PASSWORD")
            Case Enumerations.e_Logiciels.ReflexClient
                'reflexclient : 
                _strUser = "reflexclient"
                _strPwd = System.Configuration.ConfigurationManager.AppSettings("REFLEXCLIENT_PASSWORD")
            Case Enumerations.e_Logiciels.ReflexClient26
                _strUser = "user_reflexclient"
                _strPwd = System.Configuration.ConfigurationManager.AppSettings("REFLEXCLIENT26_PASSWORD")
            Case Enumerations.e_Logiciels.DirectPlanning
                _strUser = "user_directplanning"
                _strPwd = System.Configuration.ConfigurationManager.AppSettings("DIRECTPLANNING_PASSWORD")
            Case Enumerations.e_Logiciels.TFS
                _strUser = "tfs"
                _strPwd = System.Configuration.ConfigurationManager.AppSettings("TFS_PASSWORD")
        End Select
        ' Master is used because listing databases needs no application database.
        Return "Server=" & _InstanceServeur.Serveur_Instance & ";Database=master;User ID=" & _strUser & ";Password=" & _strPwd & ";Trusted_Connection=False;"
    End Function


    Private Sub f_GetListeBaseLogiciel(ByVal p_dtBase As DataTable)
        Dim _strPattern As String = String.Empty
        Select Case _eLogiciel
            Case Enumerations.e_Logiciels.Prosper
                ' Exactly two digits are required: FICH07 matches, FICH7 does not.
                _strPattern = "^FICH[0-9]{2}$"
            Case Enumerations.e_Logiciels.ReflexClient, Enumerations.e_Logiciels.ReflexClient26
                ' The optional srv_ prefix lets both srv_reflexclient12 and reflexclient12 match.
                ' Matching is case sensitive, so ReflexClient12 is skipped.
                _strPattern = "^(srv_){0,1}reflexclient[0-9]{1,3}$"
            Case Enumerations.e_Logiciels.DirectPlanning
                _strPattern = "^directplanning[0-9]{1,2}$"
            Case Enumerations.e_Logiciels.TFS
                ' Any name starting with Tfs_ matches, with or without digits.
                _strPattern = "^Tfs_.*$"
        End Select
        Dim _Regex As New System.Text.RegularExpressions.Regex(_strPattern)
        Dim _baseSQL As claBaseSQLSERVER
        Dim _key As claKeyBaseSQLSERVER
        For Each _laDatabase As DataRow In p_dtBase.Rows
            If _Regex.IsMatch(_laDatabase("database_name")) Then
                _baseSQL = New claBaseSQLSERVER(_laDatabase("database_name"))
                _key = New claKeyBaseSQLSERVER(_laDatabase("database_name"))
                ' Id is the count before insertion, so it follows the order of the schema rows,
                ' not the sorted position.
                _baseSQL.Id = _ListeBases.Count
                _ListeBases.Add(_key, _baseSQL)
            End If
        Next
    End Sub
End Class
''' <summary>
''' Plain holder for a database name and its Id; the parameterless constructor starts them as an
''' empty name and 0.
''' </summary>
Public Class claBaseSQLSERVER
    Dim _strNomBase As String
    Dim _Id As Integer
    Public Sub New()
        _strNomBase = String.Empty
        _Id = 0
    End Sub

    Public Sub New(ByVal p_NomBase As String)
        Me.New()
        _strNomBase = p_NomBase
    End Sub
    Public Sub New(ByVal p_NomBase As String, ByVal p_Id As Integer)
        Me.New()
        _strNomBase = p_NomBase
        _Id = p_Id
    End Sub

    Public Property Nom_Base As String
        Get
            Return _strNomBase
        End Get
        Set(value As String)
            _strNomBase = value
        End Set
    End Property

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property
End Class
Public Class claKeyBaseSQLSERVER
    Implements IComparable
    ''' <summary>
    ''' Public so that CompareTo can read the other key's name.
    ''' </summary>
    Public _strNomBase As String

    Public Sub New(ByVal p_Nom As String)
        _strNomBase = p_Nom
    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is claKeyBaseSQLSERVER Then
            Dim _uneKeyBase As claKeyBaseSQLSERVER = CType(obj, claKeyBaseSQLSERVER)
            ' Finds the first run of one to three digits in each name.
            Dim _RegPattern As New System.Text.RegularExpressions.Regex("[0-9]{1,3}")
            Dim _match1 As System.Text.RegularExpressions.Match = _RegPattern.Match(_strNomBase)
            Dim _match2 As System.Text.RegularExpressions.Match = _RegPattern.Match(_uneKeyBase._strNomBase)

            If _match1.Captures.Count > 0 And _match2.Captures.Count > 0 Then
                ' Numbers are compared as integers, so 2 is less than 10, whereas a string
                ' comparison would put "10" first.
                Dim _ResultNumero As Integer = CInt(_match1.Captures(0).ToString).CompareTo(CInt(_match2.Captures(0).ToString))
                ' The prefix is the text before the digits and takes precedence. For
                ' srv_reflexclient12 against reflexclient3, the prefixes srv_reflexclient and
                ' reflexclient differ, so that decides the order and the numbers are ignored.
                Dim _ResultPrefixe As Integer = Left(_strNomBase, _match1.Captures(0).Index).CompareTo(Left(_uneKeyBase._strNomBase, _match2.Captures(0).Index))
                If _ResultPrefixe <> 0 Then
                    Return _ResultPrefixe
                Else
                    Return _ResultNumero
                End If
            End If
            ' Without a number on both sides, the names are compared as plain strings.
            Return _strNomBase.CompareTo(_uneKeyBase._strNomBase) 'pas de numéro de base
        Else
            ' Comparing with anything other than a key is refused.
            Throw New ArgumentException("l'objet n'est pas une clé de base")
        End If
    End Function
End Class
