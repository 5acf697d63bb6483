Imports System.ComponentModel
Imports CalreVo.Kernel

''' <summary>
''' Holds what every window and the command line share: preferences, texts, journal,
''' configurations, SQL Server instances and scheduled tasks.
''' </summary>
Public Class claBag

    Private _oParametres As claParametres
    Private _oLocalisation As claLocalisation
    Private _oJournal As claJournalVsDataBackup
    Private _oConfigurations As claCollectionConfiguration
    ''' <summary>
    ''' Left Nothing by the constructor; InstancesSQL returns Nothing until TermineChargement has
    ''' run.
    ''' </summary>
    Private _oInstancesSQL As claCollectionSQLSERVER
    Private _oPlanification As claPlanificationTache

    Public Sub New()
        ' The product's data folder is created here, before the journal or any file is written.
        claXmlIniManager.Get_CommonAppData_Path()
        ' Preferences are loaded first because the localisation is built from their language.
        _oParametres = New claParametres
        _oLocalisation = New claLocalisation(_oParametres.Langue)
        ' The journal receives this bag when its preferences and texts exist but its
        ' configurations and task planning are still Nothing.
        _oJournal = New claJournalVsDataBackup(Me)
        _oJournal.Initialise()
        _oConfigurations = New claCollectionConfiguration
        _oPlanification = New claPlanificationTache
    End Sub

    Public ReadOnly Property Parametres As claParametres
        Get
            Return _oParametres
        End Get
    End Property

    Public ReadOnly Property Localisation As claLocalisation
        Get
            Return _oLocalisation
        End Get
    End Property

    Public ReadOnly Property Journal As claJournalVsDataBackup
        Get
            Return _oJournal
        End Get
    End Property

    Public Property Configurations As claCollectionConfiguration
        Get
            Return _oConfigurations
        End Get
        Set(value As claCollectionConfiguration)
            ' The setter swaps the whole collection; Sauvegarde looks configurations up in
            ' whichever one is current when it is called.
            _oConfigurations = value
        End Set
    End Property

    Public ReadOnly Property InstancesSQL As claCollectionSQLSERVER
        Get
            Return _oInstancesSQL
        End Get
    End Property

    Public ReadOnly Property Planification As claPlanificationTache
        Get
            Return _oPlanification
        End Get
    End Property

    ''' <summary>
    ''' The slow part of the start, done while the splash shows: the search for SQL Server
    ''' instances.
    ''' </summary>
    Public Sub TermineChargement()
        ' Each call repeats the network search and replaces the collection with a new one.
        _oInstancesSQL = New claCollectionSQLSERVER
    End Sub

    ''' <summary>
    ''' Backs up configuration p_IdConfiguration, into its own folder or, when p_blnImmediate, into
    ''' p_strRepertoire; then sends the report mail when the preferences ask for it.
    ''' </summary>
    Public Function Sauvegarde(ByVal p_IdConfiguration As Integer, ByVal p_blnImmediate As Boolean, ByVal p_strRepertoire As String) As Boolean
        ' The lookup runs before the Try; the Nothing check inside it routes an unknown Id through
        ' the same journalled error path.
        Dim oConfiguration As claConfiguration = Configurations(p_IdConfiguration)
        Dim oSauvegarde As claSauvegarde = Nothing
        Dim blnSucces As Boolean
        Dim strTitre As String

        Try
            If oConfiguration Is Nothing Then Throw New ArgumentException(Localisation.GetText(e_sLoc.Tous, "_#0099", "Aucune configuration trouvée"))
            oSauvegarde = New claSauvegarde(Me, oConfiguration)
            oSauvegarde.Repertoire_Immediat = p_strRepertoire
            ' Sauvegarde can return False without throwing; the success title set next is then
            ' replaced below.
            blnSucces = oSauvegarde.Sauvegarde(p_blnImmediate)
            strTitre = Localisation.GetText(e_sLoc.Tous, "_#0098", "Sauvegarde de la base terminée avec succès")
        Catch ex As Exception
            ' The exception message fills the text's parameter, and the same text goes into the
            ' configuration's journal entry.
            strTitre = Localisation.GetText(e_sLoc.Tous, "_#0100", "Erreur lors de la sauvegarde : %1", ex.Message)
            Journal.Ajoute_Evenement(e_SectionsLogs.Sauvegarde, p_IdConfiguration, strTitre, Localisation.GetText(e_sLoc.Tous, "_#0089", "Configuration : %1", Format(p_IdConfiguration, "00")), "0000", e_NiveauLog.Erreur)
            blnSucces = False
        End Try
        ' With an exception raised before claSauvegarde exists, the catch title stays. With False
        ' or an exception after it exists, the title points to the journal. For example, a throw
        ' inside oSauvegarde.Sauvegarde gives the journal title.
        If Not blnSucces AndAlso oSauvegarde IsNot Nothing Then strTitre = Localisation.GetText(e_sLoc.Tous, "_#0131", "Une erreur est survenue lors de l'exécution de la sauvegarde, Veuillez lire le journal de la configuration.")

        ' With "on error only", a successful backup sends nothing.
        If Parametres.Envoie_Mail_Actif AndAlso Not (blnSucces AndAlso Parametres.Envoie_Mail_Sur_Erreur) Then
            ' Reached only when mail is enabled and either the backup failed or every report is
            ' wanted. oConfiguration is Nothing here when the Id was unknown.
            Dim oMail As New claMailDataBackup(Me, oConfiguration)
            oMail.AdresseExpediteur = "expediteur@rapports.example"
            oMail.DestinataireA = Parametres.Liste_Destinataires
            oMail.ServeurSMTP = Parametres.Serveur_SMTP
            oMail.PortServeurSMTP = Parametres.Port_Serveur_SMTP
            oMail.Titre_Sauvegarde = strTitre
            oMail.Objet = My.Application.Info.ProductName & " : " & strTitre
            oMail.Date_Heure = Now
            ' File names are set only when claSauvegarde was created; a failure before that sends
            ' the report without them.
            If oSauvegarde IsNot Nothing Then
                oMail.NomFichier = oSauvegarde.Fichier_Destination
                oMail.NomFichierDoc = oSauvegarde.Fichier_Destination_Document
            End If
            ' With OrElse, EnvoieMail is not tried when ChargeMessage fails. Both failures write
            ' the same warning and leave the returned result unchanged.
            If Not oMail.ChargeMessage("RapportSauvegarde", True) OrElse Not oMail.EnvoieMail Then
                Journal.Ajoute_Evenement(e_SectionsLogs.Sauvegarde, p_IdConfiguration, Localisation.GetText(e_sLoc.Tous, "_#0068", "Erreur lors de l'envoi du rapport de sauvegarde."), Localisation.GetText(e_sLoc.Tous, "_#0089", "Configuration : %1", Format(p_IdConfiguration, "00")), "0000", e_NiveauLog.Avertissement)
            End If
        End If
        Return blnSucces
    End Function

    ''' <summary>
    ''' Text of an enumeration member in the language in use: its long text, or with p_blnCourt its
    ''' short one. A member without text gives its name.
    ''' </summary>
    Public Function getTextEnumeration(ByVal p_Valeur As [Enum], Optional ByVal p_blnCourt As Boolean = False) As String
        ' e_Jours has no Flags attribute, so a combined value such as Lundi Or Mardi (3) gives
        ' "3". No field has that name, so "3" is returned.
        Dim oChamp As Reflection.FieldInfo = p_Valeur.GetType().GetField(p_Valeur.ToString())
        If oChamp Is Nothing Then Return p_Valeur.ToString()
        Dim strCle As String = Nothing
        ' A member without DescriptionCourte falls back to its long key. For example,
        ' e_Logiciels.Prosper with p_blnCourt uses the key of its Description.
        If p_blnCourt Then
            Dim oCourt As DescriptionCourteAttribute = CType(Attribute.GetCustomAttribute(oChamp, GetType(DescriptionCourteAttribute)), DescriptionCourteAttribute)
            If oCourt IsNot Nothing Then strCle = oCourt.DescriptionCourte
        End If
        If strCle Is Nothing Then
            Dim oLong As DescriptionAttribute = CType(Attribute.GetCustomAttribute(oChamp, GetType(DescriptionAttribute)), DescriptionAttribute)
            ' A member without Description returns its bare name, unlocalised; for example,
            ' e_ModeSaisie.Creation gives "Creation".
            If oLong Is Nothing Then Return oChamp.Name
            strCle = oLong.Description
        End If
        ' The member name is passed where other calls pass a default text.
        Return Localisation.GetText(e_sLoc.Tous, strCle, oChamp.Name)
    End Function

    ''' <summary>
    ''' Connection to the master database of p_strServeur with the login of the software.
    ''' </summary>
    Public Function GetConnectionString(ByVal p_eLogiciel As e_Logiciels, ByVal p_strServeur As String) As String
        ' Aucun, or any value not listed below, keeps the empty user and password.
        Dim strUser As String = ""
        Dim strPassword As String = ""
        Select Case p_eLogiciel
            Case e_Logiciels.Prosper
                strUser = "PROSPER"
                ' A missing key leaves strPassword Nothing, which the & concatenation below turns
                ' into an empty password.
                strPassword = System.Configuration.ConfigurationManager.AppSettings("PROSPER_PASSWORD")
            Case e_Logiciels.ReflexClient
                strUser = "reflexclient"
                strPassword = System.Configuration.ConfigurationManager.AppSettings("REFLEXCLIENT_PASSWORD")
            Case e_Logiciels.ReflexClient26
                strUser = "user_reflexclient"
                strPassword = System.Configuration.ConfigurationManager.AppSettings("USER_REFLEXCLIENT_PASSWORD")
            Case e_Logiciels.DirectPlanning
                strUser = "user_directplanning"
                strPassword = System.Configuration.ConfigurationManager.AppSettings("USER_DIRECTPLANNING_PASSWORD")
            Case e_Logiciels.TFS
                strUser = "tfs"
                strPassword = System.Configuration.ConfigurationManager.AppSettings("TFS_PASSWORD")
        End Select
        ' Always targets master with SQL authentication, whatever database the configuration uses.
        ' For example, Prosper on server S gives "Server=S;Database=master;User
        ' ID=PROSPER;Password=…;Trusted_Connection=False;".
        Return "Server=" & p_strServeur & ";Database=master;User ID=" & strUser & ";Password=" & strPassword & ";Trusted_Connection=False;"
    End Function

End Class
