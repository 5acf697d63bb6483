' Runs SQL Server backups for one configuration over a connection to the server's master database,
' which is opened whenever a configuration is assigned. Sauvegarde writes a full backup and then a
' log backup into the same file. For the ReflexClient and ReflexClient26 software it first does
' the same for the companion "doc_" database. File names come from one of two helpers. The
' scheduled one also deletes the oldest ".job." files once the kept-backup limit is reached, and
' the immediate one writes ".instant." files to a separate folder. Every outcome is written to the
' bag's journal.
Imports System.Data.SqlClient
Imports System.IO


''' <summary>
''' An instance keeps its connection open between calls, so one instance serves repeated backups of
''' the configuration it was given.
''' </summary>
Public Class claSauvegarde

    Private _oConfiguration As claConfiguration
    Private _oBag As claBag

    Private _oConnection As SqlConnection

    ''' <summary>
    ''' Set once old files are pruned and never reset, so each instance prunes old scheduled backups
    ''' at most once over its lifetime.
    ''' </summary>
    Private _blnDeplacementEffectuer As Boolean
    ''' <summary>
    ''' The folder for immediate backups; it must be set before Sauvegarde(True), because only its
    ''' file helper and the backup commands read it.
    ''' </summary>
    Private _strRepertoireSauvegardeImmediate As String
    Private _strFichierDestinationDocument As String
    Private _strFichierDestination As String

    ''' <summary>
    ''' Opens no connection, so Sauvegarde returns False until a configuration is assigned through
    ''' the other constructor or the Configuration property.
    ''' </summary>
    Sub New(ByRef p_Bag As claBag)

        _oBag = p_Bag
        _oConnection = New SqlConnection
        _blnDeplacementEffectuer = False
        _strFichierDestinationDocument = String.Empty
        _strFichierDestination = String.Empty

    End Sub

    ''' <summary>
    ''' Can throw when the connection cannot be opened, because f_Initialise runs here.
    ''' </summary>
    Sub New(ByRef p_Bag As claBag, p_Configuration As claConfiguration)

        Me.New(p_Bag)
        _oConfiguration = p_Configuration
        f_Initialise()

    End Sub

    ''' <summary>
    ''' Assigning a configuration reconnects at once, using the login that matches the
    ''' configuration's software.
    ''' </summary>
    Public Property Configuration As claConfiguration
        Get
            Return _oConfiguration
        End Get
        Set(ByVal value As claConfiguration)
            _oConfiguration = value
            f_Initialise()
        End Set
    End Property

    Public Property Repertoire_Immediat As String
        Get
            Return _strRepertoireSauvegardeImmediate
        End Get
        Set(ByVal value As String)
            _strRepertoireSauvegardeImmediate = value
        End Set
    End Property

    ''' <summary>
    ''' Holds only the file name, not the folder, of the last "doc_" backup; it is set only for
    ''' ReflexClient and ReflexClient26, and otherwise keeps its earlier value.
    ''' </summary>
    Public ReadOnly Property Fichier_Destination_Document As String
        Get
            Return _strFichierDestinationDocument
        End Get
    End Property
    ''' <summary>
    ''' File name, without folder, of the last main-database backup, set just before its commands
    ''' run, so it is filled even if the backup then fails.
    ''' </summary>
    Public ReadOnly Property Fichier_Destination As String
        Get
            Return _strFichierDestination
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when every command succeeds; a closed connection returns False without a
    ''' journal entry, and any exception is logged and returns False.
    ''' </summary>
    Public Function Sauvegarde(Optional ByVal p_blnImmediate As Boolean = False) As Boolean

        Dim strCommande As String = String.Empty

        ' Both timestamps have one-second precision: an immediate backup is named from dteDebut
        ' and a scheduled one from dteExecution, so both files of one run share a stamp.
        Dim dteDebut As DateTime = DateTime.Now
        Dim strNomFichier As String
        Dim strRepertoireDestination As String

        Dim dteExecution As DateTime = DateTime.Now

        Try

            ' The connection is opened only by f_Initialise, so a missing configuration or a
            ' failed open ends here.
            If _oConnection.State = ConnectionState.Open Then
                If _oConfiguration IsNot Nothing Then

                    _oBag.Journal.Ajoute_Evenement(e_SectionsLogs.Sauvegarde, _oConfiguration.Identifiant, _oBag.Localisation.GetText(e_sLoc.Tous, "_#0097", "Lancement de la sauvegarde vers : %1", {_oConfiguration.Repertoire_Destination}), _oBag.Localisation.GetText(e_sLoc.Tous, "_#0089", "Configuration : %1", {Format(_oConfiguration.Identifiant, "00")}), "0000", e_NiveauLog.Evenement)

                    'La premiere base d'abord qui est DOC il faut dabord sauvegarde de manière complete en changeant les droits en premiers
                    Select Case _oConfiguration.Logiciel
                        ' Only these two software types have a companion "doc_" database, and it
                        ' is backed up before the main database.
                        Case e_Logiciels.ReflexClient, e_Logiciels.ReflexClient26
                            If p_blnImmediate Then
                                strNomFichier = f_GetNomFichierSauvegardeImmediate(True, dteDebut)
                                strRepertoireDestination = _strRepertoireSauvegardeImmediate
                            Else
                                strNomFichier = f_GetNomFichierSauvegarde(dteExecution, True)
                                strRepertoireDestination = _oConfiguration.Repertoire_Destination
                            End If
                            ' The scheduled helper also prunes old files and deletes any file
                            ' already using this name, so the NOINIT backups below start from an
                            ' empty file.
                            _strFichierDestinationDocument = strNomFichier

                            ' Database names cannot be passed as parameters inside brackets, so
                            ' the name is escaped into the text while @Base serves only the
                            ' existence test; a missing "doc_" database skips the step silently.
                            strCommande = "if exists(select * from sysdatabases where name = @Base)"
                            strCommande += "ALTER DATABASE  [doc_" & f_EchappeNom(_oConfiguration.Base) & "]  SET RECOVERY FULL;"

                            Using oCommand As SqlCommand = _oConnection.CreateCommand
                                oCommand.CommandTimeout = 0
                                oCommand.CommandText = strCommande
                                ' Recovery is set to FULL first because SQL Server refuses BACKUP
                                ' LOG under the simple recovery model.
                                oCommand.Parameters.AddWithValue("@Base", "doc_" & _oConfiguration.Base)
                                oCommand.ExecuteNonQuery()
                            End Using

                            strCommande = "if exists(select * from sysdatabases where name = @Base)"
                            ' With NOINIT the full backup and the log backup below are appended to
                            ' the same file as two backup sets.
                            strCommande += "BACKUP DATABASE [doc_" & f_EchappeNom(_oConfiguration.Base) & "]   TO  DISK = @Disk  WITH NOFORMAT,  NOINIT,    NAME = @Name   "
                            Using oCommand As SqlCommand = _oConnection.CreateCommand
                                oCommand.CommandTimeout = 0
                                oCommand.CommandText = strCommande
                                oCommand.Parameters.AddWithValue("@Base", "doc_" & _oConfiguration.Base)
                                oCommand.Parameters.AddWithValue("@Disk", strRepertoireDestination & "\" & strNomFichier)
                                oCommand.Parameters.AddWithValue("@Name", If(_oConfiguration.Description, String.Empty))
                                oCommand.ExecuteNonQuery()
                            End Using

                            strCommande = "if exists(select * from sysdatabases where name = @Base)"
                            ' The log backup needs the full backup just taken as its base, so this
                            ' order must be kept.
                            strCommande += "BACKUP LOG [doc_" & f_EchappeNom(_oConfiguration.Base) & "]   TO  DISK = @Disk WITH NOINIT   "
                            Using oCommand As SqlCommand = _oConnection.CreateCommand
                                oCommand.CommandTimeout = 0
                                oCommand.CommandText = strCommande
                                oCommand.Parameters.AddWithValue("@Base", "doc_" & _oConfiguration.Base)
                                oCommand.Parameters.AddWithValue("@Disk", strRepertoireDestination & "\" & strNomFichier)
                                oCommand.ExecuteNonQuery()
                            End Using

                    End Select

                    ' Same naming choice as for the doc database, but without the "Doc_" prefix;
                    ' for scheduled runs, pruning has already happened if the doc step ran.
                    If p_blnImmediate Then
                        strNomFichier = f_GetNomFichierSauvegardeImmediate(False, dteDebut)
                        strRepertoireDestination = _strRepertoireSauvegardeImmediate
                    Else
                        strNomFichier = f_GetNomFichierSauvegarde(dteExecution)
                        strRepertoireDestination = _oConfiguration.Repertoire_Destination
                    End If
                    _strFichierDestination = strNomFichier

                    ' For the main database a null Base becomes an empty name, so the existence
                    ' test fails and the recovery change is skipped.
                    strCommande = "if exists(select * from sysdatabases where name = @Base)"
                    strCommande += "ALTER DATABASE  [" & f_EchappeNom(_oConfiguration.Base) & "]  SET RECOVERY FULL;"
                    Using oCommand As SqlCommand = _oConnection.CreateCommand
                        oCommand.CommandTimeout = 0
                        oCommand.CommandText = strCommande
                        oCommand.Parameters.AddWithValue("@Base", If(_oConfiguration.Base, String.Empty))
                        oCommand.ExecuteNonQuery()
                    End Using

                    ' Unlike the other commands, this one has no existence test, so a missing main
                    ' database raises an error that the Catch below logs.
                    strCommande = "BACKUP DATABASE [" & f_EchappeNom(_oConfiguration.Base) & "]   TO  DISK = @Disk  WITH NOFORMAT,  NOINIT,    NAME = @Name   "
                    Using oCommand As SqlCommand = _oConnection.CreateCommand
                        oCommand.CommandTimeout = 0
                        oCommand.CommandText = strCommande
                        oCommand.Parameters.AddWithValue("@Disk", strRepertoireDestination & "\" & strNomFichier)
                        oCommand.Parameters.AddWithValue("@Name", If(_oConfiguration.Description, String.Empty))
                        oCommand.ExecuteNonQuery()
                    End Using

                    ' Appended to the same file as the full backup, which leaves one file holding
                    ' a full backup plus its log backup.
                    strCommande = "if exists(select * from sysdatabases where name = @Base)"
                    strCommande += "BACKUP LOG [" & f_EchappeNom(_oConfiguration.Base) & "]   TO  DISK = @Disk WITH NOINIT   "
                    Using oCommand As SqlCommand = _oConnection.CreateCommand
                        oCommand.CommandTimeout = 0
                        oCommand.CommandText = strCommande
                        oCommand.Parameters.AddWithValue("@Base", If(_oConfiguration.Base, String.Empty))
                        oCommand.Parameters.AddWithValue("@Disk", strRepertoireDestination & "\" & strNomFichier)
                        oCommand.ExecuteNonQuery()
                    End Using

                    ' The success message differs only in telling an immediate backup from a
                    ' scheduled one.
                    If p_blnImmediate Then
                        _oBag.Journal.Ajoute_Evenement(e_SectionsLogs.Sauvegarde, _oConfiguration.Identifiant, _oBag.Localisation.GetText(e_sLoc.Tous, "_#0147", "Sauvegarde ponctuelle de la base terminée avec succès", {}), _oBag.Localisation.GetText(e_sLoc.Tous, "_#0089", "Configuration : %1", {Format(_oConfiguration.Identifiant, "00")}), "0000", e_NiveauLog.Succes)
                    Else
                        _oBag.Journal.Ajoute_Evenement(e_SectionsLogs.Sauvegarde, _oConfiguration.Identifiant, _oBag.Localisation.GetText(e_sLoc.Tous, "_#0098", "Sauvegarde de la base terminée avec succès", {}), _oBag.Localisation.GetText(e_sLoc.Tous, "_#0089", "Configuration : %1", {Format(_oConfiguration.Identifiant, "00")}), "0000", e_NiveauLog.Succes)
                    End If

                Else
                    _oBag.Journal.Ajoute_Evenement(e_SectionsLogs.Application, 0, _oBag.Localisation.GetText(e_sLoc.Tous, "_#0099", "Aucune configuration trouvée", {}), _oBag.getTextEnumeration(e_SectionsLogs.Sauvegarde, False), "0100", e_NiveauLog.Erreur)
                    Return False
                End If
            Else
                ' The connection is not open, which happens when no configuration was ever
                ' assigned.
                Return False
            End If

        Catch ex As Exception
            ' Reached only after the configuration was found non-null, so reading its Identifiant
            ' here is sound.
            _oBag.Journal.Ajoute_Evenement(e_SectionsLogs.Sauvegarde, _oConfiguration.Identifiant, _oBag.Localisation.GetText(e_sLoc.Tous, "_#0100", "Erreur lors de la sauvegarde : %1", {ex.Message}), _oBag.Localisation.GetText(e_sLoc.Tous, "_#0089", "Configuration : %1", {Format(_oConfiguration.Identifiant, "00")}), "0000", e_NiveauLog.Erreur)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Doubles each closing bracket so the name stays inside its [ ] delimiters: "a]b" becomes
    ''' "a]]b" and is used as [a]]b].
    ''' </summary>
    Private Function f_EchappeNom(p_Nom As String) As String

        If p_Nom Is Nothing Then Return String.Empty
        Return p_Nom.Replace("]", "]]")

    End Function

    Private Sub f_Initialise()

        ' A connection opened for a previous configuration is closed before it takes the new one.
        _oConnection.Close()
        ' Close is harmless on a connection that was never opened, so the first call and later
        ' reconnections share this path.
        _oConnection.ConnectionString = f_GetConnectionString()
        _oConnection.Open()
        ' When the state is not open the field is cleared and an exception is raised, so the
        ' caller's constructor or setter fails.
        If _oConnection.State <> ConnectionState.Open Then
            _oConnection = Nothing
            Throw New Exception("Database Connection Error")
        End If

    End Sub

    ''' <summary>
    ''' Picks the SQL login from the configuration's software and reads its password from the
    ''' application settings; any other software leaves the user and password empty.
    ''' </summary>
    Private Function f_GetConnectionString() As String

        Dim strUser As String = ""
        Dim strPassword As String = ""

        Select Case _oConfiguration.Logiciel
            Case e_Logiciels.Prosper
                strUser = "PROSPER"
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

        ' Connects to master so that backups and recovery changes can target any database; a
        ' timeout of 0 means waiting without limit, as CommandTimeout = 0 does for the commands.
        Return "Server=" & _oConfiguration.Serveur & ";Database=master;User ID=" & strUser & ";Password=" & strPassword & ";Trusted_Connection=False;Connection Timeout=0;"

    End Function

    ''' <summary>
    ''' Files are named "Config.NN.[Doc_]Base.job.yyyy-MM-dd-HH-mm-ss.bak", with NN the identifier
    ''' on two digits. Only files without the "Doc_" prefix are found by the search and counted.
    ''' </summary>
    Private Function f_GetNomFichierSauvegarde(p_DteExecution As DateTime, Optional ByVal p_blnDoc As Boolean = False) As String

        Dim strNom As String = String.Empty

        Dim lstFichier As New List(Of DateTime)

        Dim lngNombre As Int32
        Dim lstMatch As Text.RegularExpressions.Match
        Dim dteFichier As DateTime

        lngNombre = 0
        strNom = String.Empty

        'on select que les fichier .bak et on verifie si il font partie des fichier de sauvegarde generer par le backup.dbcc. Si c'est le cas on verifie leur qte afin de savoir sr  des fichier deviennet caduc et doivent donc etres supprimé.
        For Each strFichier As String In FileIO.FileSystem.GetFiles(_oConfiguration.Repertoire_Destination, FileIO.SearchOption.SearchTopLevelOnly, "Config." & Format(_oConfiguration.Identifiant, "00") & "." & _oConfiguration.Base & ".job.*.bak")

            dteFichier = DateTime.MinValue
            ' The regex captures the date and the three time parts of a name. These are rebuilt as
            ' "yyyy-MM-dd HH:mm:ss" so TryParse can read them, and a failed parse leaves MinValue,
            ' which the next test discards.
            lstMatch = Text.RegularExpressions.Regex.Match(strFichier, ".job.([0-9]{4}\-[0-9]{2}\-[0-9]{2})-([0-9]{2})-([0-9]{2})-([0-9]{2}).bak")

            If lstMatch.Length > 0 Then

                ' Every name the regex matches is counted, even one whose stamp later fails to
                ' parse, so lngNombre can exceed the list length.
                lngNombre += 1

                DateTime.TryParse(lstMatch.Groups(1).Value & " " & lstMatch.Groups(2).Value & ":" & lstMatch.Groups(3).Value & ":" & lstMatch.Groups(4).Value, dteFichier)

                If DateTime.Compare(dteFichier, DateTime.MinValue) <> 0 Then

                    ' Insertion sort into ascending order, so index 0 always holds the oldest
                    ' stamp.
                    Dim blnInserer As Boolean = False
                    Dim i As Integer = 0
                    While i < lstFichier.Count And blnInserer = False
                        If DateTime.Compare(dteFichier, lstFichier(i)) <= 0 Then
                            lstFichier.Insert(i, dteFichier)
                            blnInserer = True
                        End If
                        i += 1
                    End While

                    If blnInserer = False Then
                        lstFichier.Add(dteFichier)
                    End If

                End If

            End If

        Next

        ' Example with 3 backups kept and 4 found: the loop deletes the two oldest and leaves 2,
        ' so the file about to be written brings the total back to 3.
        If _oConfiguration.Nombre_Sauvegarde_Concervee <= lngNombre And _blnDeplacementEffectuer = False Then
            _blnDeplacementEffectuer = True

            While lstFichier.Count >= _oConfiguration.Nombre_Sauvegarde_Concervee

                If FileIO.FileSystem.FileExists(_oConfiguration.Repertoire_Destination & "\Config." & Format(_oConfiguration.Identifiant, "00") & "." & _oConfiguration.Base & ".job." & Format(lstFichier(0), "yyyy-MM-dd-HH-mm-ss") & ".bak") = True Then
                    FileIO.FileSystem.DeleteFile(_oConfiguration.Repertoire_Destination & "\Config." & Format(_oConfiguration.Identifiant, "00") & "." & _oConfiguration.Base & ".job." & Format(lstFichier(0), "yyyy-MM-dd-HH-mm-ss") & ".bak")
                End If

                ' Each deleted stamp also removes the companion "Doc_" file of the same stamp,
                ' even though those files were never counted.
                If FileIO.FileSystem.FileExists(_oConfiguration.Repertoire_Destination & "\Config." & Format(_oConfiguration.Identifiant, "00") & ".Doc_" & _oConfiguration.Base & ".job." & Format(lstFichier(0), "yyyy-MM-dd-HH-mm-ss") & ".bak") = True Then
                    FileIO.FileSystem.DeleteFile(_oConfiguration.Repertoire_Destination & "\Config." & Format(_oConfiguration.Identifiant, "00") & ".Doc_" & _oConfiguration.Base & ".job." & Format(lstFichier(0), "yyyy-MM-dd-HH-mm-ss") & ".bak")
                End If

                lstFichier.RemoveAt(0)

            End While
        End If

        ' A file with the same name, written earlier within the same second, is deleted so the
        ' appended backup sets do not pile onto it.
        strNom = "Config." & Format(_oConfiguration.Identifiant, "00") & "." & IIf(p_blnDoc, "Doc_", "") & _oConfiguration.Base & ".job." & Format(p_DteExecution, "yyyy-MM-dd-HH-mm-ss") & ".bak"
        If FileIO.FileSystem.FileExists(_oConfiguration.Repertoire_Destination & "\" & strNom) = True Then
            FileIO.FileSystem.DeleteFile(_oConfiguration.Repertoire_Destination & "\" & strNom)
        End If

        Return strNom

    End Function
    ''' <summary>
    ''' Immediate backups use ".instant." instead of ".job.", so scheduled pruning never finds them
    ''' and nothing here deletes old ones.
    ''' </summary>
    Private Function f_GetNomFichierSauvegardeImmediate(p_blnDoc As Boolean, p_Date As Date) As String

        Dim strNom As String = String.Empty

        strNom = Format(p_Date, "yyyy-MM-dd-HH-mm-ss")

        ' Only an existing file with exactly the same name is removed, so the NOINIT backups start
        ' a fresh file.
        If FileIO.FileSystem.FileExists(_strRepertoireSauvegardeImmediate & "\Config." & Format(_oConfiguration.Identifiant, "00") & "." & IIf(p_blnDoc, "Doc_", "") & _oConfiguration.Base & ".instant." & strNom & ".bak") = True Then
            FileIO.FileSystem.DeleteFile(_strRepertoireSauvegardeImmediate & "\Config." & Format(_oConfiguration.Identifiant, "00") & "." & IIf(p_blnDoc, "Doc_", "") & _oConfiguration.Base & ".instant." & strNom & ".bak")
        End If

        Return "Config." & Format(_oConfiguration.Identifiant, "00") & "." & IIf(p_blnDoc, "Doc_", "") & _oConfiguration.Base & ".instant." & strNom & ".bak"

    End Function

End Class
