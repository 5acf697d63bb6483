''' <summary>
''' Supplies the values for the placeholders and conditions of a backup notification mail template.
''' GetValeur answers general fields from the properties the caller sets, such as the file names,
''' title and date. GetValeurChamp answers fields of the "configuration" table from the attached
''' configuration. TestCondition checks which software that configuration uses. Only the second and
''' third constructors attach a configuration. Without one, table fields return an empty string and
''' every condition is False.
''' </summary>
Public Class claMailDataBackup
    Inherits claMail

    Private _oConfiguration As claConfiguration
    Private _strNomFichier As String
    Private _strNomFichierDoc As String
    Private _strTitreSauvegarde As String
    Private _dteDateHeure As DateTime


    Public Sub New(ByRef p_claBag As claBag)
        MyBase.New(p_claBag)
        Me._strNomFichierDoc = String.Empty
        Me._strNomFichier = String.Empty
    End Sub

    ''' <summary>
    ''' This constructor and the next leave both file name fields unset, so GetValeur returns
    ''' Nothing for filename and filename_doc until the caller sets them.
    ''' </summary>
    Public Sub New(ByRef p_claBag As claBag, ByRef p_oConfig As claConfiguration)
        MyBase.New(p_claBag)
        Me._oConfiguration = p_oConfig
    End Sub

    ''' <summary>
    ''' The configuration is looked up in the bag by p_intConfig. If that lookup gives Nothing, the
    ''' mail acts as if no configuration had been given.
    ''' </summary>
    Public Sub New(ByRef p_claBag As claBag, ByRef p_intConfig As Integer)
        MyBase.New(p_claBag)
        Me._oConfiguration = p_claBag.Configurations(p_intConfig)
    End Sub

    Public Property NomFichier As String
        Get
            Return _strNomFichier
        End Get
        Set(value As String)
            _strNomFichier = value
        End Set
    End Property

    Public Property NomFichierDoc As String
        Get
            Return _strNomFichierDoc
        End Get
        Set(value As String)
            _strNomFichierDoc = value
        End Set
    End Property


    Public Property Titre_Sauvegarde As String
        Get
            Return _strTitreSauvegarde
        End Get
        Set(value As String)
            _strTitreSauvegarde = value
        End Set
    End Property

    Public Property Date_Heure As DateTime
        Get
            Return _dteDateHeure
        End Get
        Set(value As Date)
            _dteDateHeure = value
        End Set
    End Property

    ''' <summary>
    ''' Field names must match exactly in lowercase. date_time joins the localisation's short date
    ''' and short time patterns with a space. Any other name returns the text "Unknown field"
    ''' instead of failing.
    ''' </summary>
    Friend Overrides Function GetValeur(ByVal p_strChamp As Object) As String
        Select Case p_strChamp.ToString
            Case Is = "message_title"
                Return Me.Titre_Sauvegarde
            Case Is = "date_time"
                Return Format(Me._dteDateHeure, Me._oBag.Localisation.DateTimeInfo.ShortDatePattern & " " & Me._oBag.Localisation.DateTimeInfo.ShortTimePattern)
            Case Is = "filename"
                Return Me._strNomFichier
            Case Is = "filename_doc"
                Return Me._strNomFichierDoc
            Case Is = "language"
                Return Me._oBag.Localisation.Language
            Case Is = "nom_machine"
                Return Environment.MachineName
            Case Else
                Return "Unknown field"
        End Select
    End Function

    ''' <summary>
    ''' Any table other than "configuration" gives an empty string. For id, the localised text
    ''' receives the identifier as two digits, so 3 is passed as "03".
    ''' </summary>
    Friend Overrides Function GetValeurChamp(ByVal p_strTable As Object, ByVal p_strChamp As Object) As Object
        If Me._oConfiguration Is Nothing Then
            Return ""
        Else
            If p_strTable = "configuration" Then
                Select Case p_strChamp
                    Case Is = "id"
                        Return Me._oBag.Localisation.GetText(e_sLoc.Tous, "_#0089", "Configuration : %1", Format(Me._oConfiguration.Identifiant, "00"))
                    Case Is = "description"
                        Return Me._oConfiguration.Description
                    Case Is = "serveur"
                        Return Me._oConfiguration.Serveur
                    Case Is = "base"
                        Return Me._oConfiguration.Base
                    Case Is = "software"
                        Return Me._oBag.getTextEnumeration(Me._oConfiguration.Logiciel)
                    Case Is = "directory"
                        Return Me._oConfiguration.Repertoire_Destination
                    Case Else
                        Return "Unknown data field"
                End Select
            Else
                Return ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Expects a non-empty test name. A leading "!" inverts the result, and Replace then strips
    ''' every "!" in the name. Matching ignores case. For example, "!prosper" with a Prosper
    ''' configuration gives blnValeur True and returns False. DIRECTPLANNING and unknown names are
    ''' False, or True when inverted. Without a configuration the result is False even with "!".
    ''' </summary>
    Friend Overrides Function TestCondition(p_Test As String) As Boolean
        Dim blnValeur As Boolean
        Dim blnInverse As Boolean

        blnInverse = False

        If Me._oConfiguration Is Nothing Then
            Return False
        Else

            If p_Test.Substring(0, 1) = "!" Then
                blnInverse = True
                p_Test = p_Test.Replace("!", "")
            End If

            Select Case p_Test.ToUpper
                Case Is = "REFLEXCLIENT"
                    If Me._oConfiguration.Logiciel = Enumerations.e_Logiciels.ReflexClient Then
                        blnValeur = True
                    End If
                Case Is = "PROSPER"
                    If Me._oConfiguration.Logiciel = Enumerations.e_Logiciels.Prosper Then
                        blnValeur = True
                    End If
                Case Is = "DIRECTPLANNING"
                    blnValeur = False
                Case Else
                    blnValeur = False
            End Select

            If blnInverse Then
                Return Not blnValeur
            Else
                Return blnValeur
            End If

        End If

    End Function

End Class
