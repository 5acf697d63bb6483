Imports System.IO
Imports CalreVo.Kernel
Imports Calrevo.PlanificateurTache
Imports CalreVo.Controls
Imports MelsaRio

''' <summary>
''' The program's own classes, joined as the program joins them. Every test starts from an empty
''' data folder and an empty task folder.
''' </summary>
Public Class MelsaRioTests
    Implements IDisposable

    ''' <summary>
    ''' The data folder as this process names it, and as MelsaRio.exe names it (the journal's).
    ''' </summary>
    Private ReadOnly _strDonnees As String = claXmlIniManager.Get_CommonAppData_Path()
    ''' <summary>
    ''' The run-now test copies its configuration file here, so that the program started by the task
    ''' can find it.
    ''' </summary>
    Private ReadOnly _strProgramme As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Example Vendor", "MelsaRio")

    Public Sub New()
        Directory.CreateDirectory(_strProgramme)
        For Each strFichier As String In Directory.GetFiles(_strDonnees).Concat(Directory.GetFiles(_strProgramme))
            File.Delete(strFichier)
        Next
        Dim strTaches As String = Path.Combine(Path.GetTempPath(), "melsario-tests-tasks")
        If Directory.Exists(strTaches) Then Directory.Delete(strTaches, True)
        Environment.SetEnvironmentVariable("MELSARIO_TASKS", strTaches)
        ' The logon stand-in knows the account user of this domain, with an empty password.
        Dim strComptes As String = Path.Combine(Path.GetTempPath(), "melsario-tests-accounts")
        ' One line per account, "DOMAIN\name:" followed by the password, which is empty here.
        File.WriteAllText(strComptes, Environment.UserDomainName & "\user:" & vbLf)
        Environment.SetEnvironmentVariable("MELSARIO_ACCOUNTS", strComptes)
        ' The language of the default preferences, as Main applies it.
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("fr-FR")
    End Sub

    ''' <summary>
    ''' Describes a weekly backup on Monday and Thursday at 22:30, keeping 3 copies. Only the time
    ''' of day of Heure_Planification is checked by the task tests.
    ''' </summary>
    Private Shared Function NouvelleConfiguration(ByVal p_Logiciel As e_Logiciels, ByVal p_strBase As String) As claConfiguration
        Return New claConfiguration With {.Description = "Test " & p_strBase, .Logiciel = p_Logiciel, .Serveur = "SRV\INST", .Base = p_strBase,
                                          .Repertoire_Destination = Path.GetTempPath(), .Nombre_Sauvegarde_Concervee = 3, .Planification_Active = True,
                                          .Heure_Planification = #1/1/2000 10:30:00 PM#, .Compte = "DOM\user",
                                          .Jours_Planification = Declencheur.Jours.Lundi Or Declencheur.Jours.Jeudi}
    End Function

    <Fact>
    Public Sub Start_LogsItsEvents_AndTheJournalKeepsThemForTheNextRun()
        Dim oBag As New claBag
        ' The main window is configured and disposed between the load and the save, so it must
        ' leave the journal able to save.
        Assert.True(oBag.Journal.ChargeJournal())
        oBag.Journal.Ajoute_Evenement(e_SectionsLogs.Application, "Démarrage de l'application")
        Dim frm As New frm_Main(oBag)
        frm.Formulaire_Configurer()
        frm.Dispose()
        Assert.True(oBag.Journal.Sauvegarde())

        Dim oSuivant As New claBag
        oSuivant.Journal.ChargeJournal()
        ' A run that logs nothing saves an empty change file.
        Assert.True(oSuivant.Journal.Sauvegarde())
        Dim tbl As DataTable = oSuivant.Journal.Journal.Tables("Evenements")
        ' The second bag reads back the single event from the first run. Its sections are
        ' Application then Sauvegarde, in that order.
        Assert.Equal(1, tbl.Rows.Count)
        Assert.Equal("Démarrage de l'application", tbl.Rows(0)("Description"))
        Assert.Equal({CShort(e_SectionsLogs.Application), CShort(e_SectionsLogs.Sauvegarde)}, oSuivant.Journal.Sections.Keys)
    End Sub

    <Fact>
    Public Sub Journal_PurgeDeletesEventsOlderThanTwelveMonths_AndEraseEmptiesIt()
        Dim oBag As New claBag
        oBag.Journal.ChargeJournal()
        Dim tbl As dsJournal.EvenementsDataTable = CType(oBag.Journal.Journal, dsJournal).Evenements
        ' Two events are added: one 14 months old and one 20 days old.
        For Each dte As Date In {Today.AddMonths(-14), Today.AddDays(-20)}
            Dim r As dsJournal.EvenementsRow = tbl.NewEvenementsRow()
            r.Id_Section = 1 : r.Id_Categorie = 0 : r.Niveau = e_NiveauLog.Evenement : r.Description = dte.ToString : r.DateHeure = dte
            tbl.AddEvenementsRow(r)
        Next
        oBag.Journal.Purge()
        ' Only current rows are counted, so rows that Purge marks as deleted but still holds in
        ' the table are not counted; the 20-day-old event is the one left.
        Assert.Equal(1, tbl.Select("", "", DataViewRowState.CurrentRows).Length)
        Assert.True(oBag.Journal.Efface_Journal())
        Assert.Equal(0, oBag.Journal.Journal.Tables("Evenements").Rows.Count)

        ' A journal kept in another folder finds its change files there, with their categories.
        Dim strAutre As String = Path.Combine(Path.GetTempPath(), "melsario-tests-journal")
        ' The folder is recreated so that no change file from an earlier run is read.
        If Directory.Exists(strAutre) Then Directory.Delete(strAutre, True)
        Directory.CreateDirectory(strAutre)
        oBag = New claBag
        oBag.Journal.ChargeJournal(strAutre, "Autre.log")
        oBag.Journal.Ajoute_Evenement(e_SectionsLogs.Sauvegarde, 5, "Événement de la configuration 5")
        oBag.Journal.Sauvegarde()
        oBag = New claBag
        oBag.Journal.ChargeJournal(strAutre, "Autre.log")
        ' The category given to Ajoute_Evenement (5) survives the save and the reload from the
        ' other folder.
        Assert.Equal(5, CInt(oBag.Journal.Journal.Tables("Evenements").Rows.Cast(Of DataRow).Single()("Id_Categorie")))
    End Sub

    <Fact>
    Public Sub Preferences_AreCheckedThenSaved_ForTheNextStart()
        Using frm As New frm_Preferences(New claBag)
            frm.Formulaire_Configurer()
            frm.Show()
            ' The form's controls are reached by name through Membre, so renaming a control breaks
            ' these steps only when the test runs.
            CType(Membre(frm, "chk_EnvoiMail"), VSCheckBox).Checked = True
            CType(Membre(frm, "txt_Port"), VSTextBox).BoxText = "2525"
            CType(Membre(frm, "txt_Email_Destinataire"), VSTextBox).BoxText = "a@exemple.fr"
            Dim btn_OK As Button = CType(Membre(frm, "btn_OK"), Button)
            ' With mail turned on but no SMTP server entered yet, OK shows exactly one message,
            ' titled "Contrôle des préférences".
            Assert.Equal({"Contrôle des préférences"}, FermeMessages(AddressOf btn_OK.PerformClick))
            CType(Membre(frm, "txt_Email_SMTP"), VSTextBox).BoxText = "localhost"
            CType(Membre(frm, "txt_Email_Destinataire"), VSTextBox).BoxText = "a@exemple.fr;pas-une-adresse"
            ' A recipient list holding a word that is not an address is refused with one message.
            Assert.Single(FermeMessages(AddressOf btn_OK.PerformClick))
            CType(Membre(frm, "txt_Email_Destinataire"), VSTextBox).BoxText = "a@exemple.fr; b@exemple.fr"
            CType(Membre(frm, "txt_Port"), VSTextBox).BoxText = ""
            ' Two addresses separated by "; " are accepted, but an empty port is refused.
            Assert.Single(FermeMessages(AddressOf btn_OK.PerformClick))
            ' None of the refused clicks has written the preferences file.
            Assert.False(File.Exists(Path.Combine(_strDonnees, "Preferences.xml")))
            CType(Membre(frm, "txt_Port"), VSTextBox).BoxText = "2525"
            CType(Membre(frm, "chk_Email_Erreur"), VSCheckBox).Checked = True
            ' With every field valid, OK shows no message and saves; a fresh claBag then reads the
            ' values back.
            Assert.Empty(FermeMessages(AddressOf btn_OK.PerformClick))
        End Using
        Dim oRelu As claParametres = New claBag().Parametres
        Assert.Equal({"localhost", "a@exemple.fr; b@exemple.fr"}, {oRelu.Serveur_SMTP, oRelu.Liste_Destinataires})
        Assert.Equal(2525, oRelu.Port_Serveur_SMTP)
        Assert.True(oRelu.Envoie_Mail_Actif And oRelu.Envoie_Mail_Sur_Erreur)
    End Sub

    <Fact>
    Public Sub Language_SavedInThePreferences_GivesItsTextsAtTheNextStart()
        ' The thread's UI culture is changed below, so it is put back in Finally.
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            Dim oBag As New claBag
            oBag.Parametres.Langue = "en"
            oBag.Parametres.Sauvegarder()
            oBag = New claBag
            ' As Main does at start.
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(oBag.Localisation.Language)
            ' After the culture is taken from the saved language "en", key _#0089 gives its
            ' English text with "07" put in.
            Assert.Equal("Configuration: 07", oBag.Localisation.GetText(e_sLoc.Tous, "_#0089", "?", "07"))
            Assert.Equal("Tuesday", oBag.getTextEnumeration(e_Jours.Mardi))
            ' No text exists for _#9999, so the default is returned with %1 replaced by 5.
            Assert.Equal("défaut 5", oBag.Localisation.GetText(e_sLoc.Tous, "_#9999", "défaut %1", 5))
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = oCulture
        End Try
    End Sub

    <Fact>
    Public Sub Tasks_AreRegistered_Replaced_AndRemoved()
        Dim oPlanif As New claPlanificationTache
        ' The configuration is saved first; the assertions below show it got identifier 1.
        Dim oConfig As claConfiguration = NouvelleConfiguration(e_Logiciels.Prosper, "FICH02")
        oConfig.Enregistrement()
        Assert.True(oPlanif.AjouterTache(oConfig, "DOM\user", "secret"))

        ' A fresh claPlanificationTache reads the task back from the task folder, so nothing is
        ' served from oPlanif's own state.
        Dim t As Tache = New claPlanificationTache().getTache(oConfig.Identifiant)
        Assert.Equal("MelsaRio_Config_001", t.Nom_Tache)
        Assert.Equal("/config:1", t.Ligne_Commande)
        Assert.Equal(267011, t.Etat)
        Dim d As Declencheur = t.Declencheurs.Single()
        Assert.Equal(Declencheur.Type_Planification.Hebdomadaire, d.TriggerType)
        Assert.Equal(Declencheur.Jours.Lundi Or Declencheur.Jours.Jeudi, d.DayOfTheWeek)
        Assert.Equal(New TimeSpan(22, 30, 0), d.HeureDemarrage.TimeOfDay)

        oConfig.Planification_Active = False
        oConfig.ExecutionSiLoguer = True
        ' Turning planning off and asking to run only when logged on must set both flags, and the
        ' task must still have a single trigger, so replacing a task does not stack triggers.
        Assert.True(oPlanif.ModifierTache(oConfig, "DOM\user", "secret"))
        t = oPlanif.getTache(oConfig.Identifiant)
        Assert.Equal(Tache.TaskFlags.TASK_FLAG_DISABLED Or Tache.TaskFlags.TASK_FLAG_RUN_ONLY_IF_LOGGED_ON, t.Flags)
        Assert.Equal(267010, t.Etat)
        Assert.Equal(1, t.Declencheurs.Count)

        Assert.True(oPlanif.SupprimerTache(oConfig))
        Assert.Null(oPlanif.getTache(oConfig.Identifiant))
        ' A second delete of the same task returns False, and the task list is then empty.
        Assert.False(oPlanif.SupprimerTache(oConfig))
        Assert.Empty(oPlanif.GetListeTache())
    End Sub

    ''' <summary>
    ''' Waits, 10 seconds at most, until a server accepts connections on loopback port p_intPort.
    ''' </summary>
    Private Shared Sub AttendrePort(ByVal p_intPort As Integer)
        ' Tries to connect every 100 ms until the deadline. When time runs out it returns without
        ' error, and the steps that follow fail on their own.
        Dim dteFin As Date = Now.AddSeconds(10)
        Do Until Now > dteFin
            Try
                Using c As New Net.Sockets.TcpClient("localhost", p_intPort)
                End Using
                Exit Do
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Private Shared Function PortLibre() As Integer
        ' Port 0 lets the system pick a free loopback port; the listener is stopped so that the
        ' server under test can bind that port.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim intPort As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Return intPort
    End Function

    ''' <summary>
    ''' Starts the real SMTP server (aiosmtpd) on loopback, runs p_Action, and returns what the
    ''' server printed of the messages it received.
    ''' </summary>
    Private Shared Function AvecServeurSMTP(ByVal p_intPort As Integer, ByVal p_Action As Action) As String
        ' -u keeps Python's output unbuffered, so each line reaches OutputDataReceived as it is
        ' printed.
        Dim oInfo As New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" & p_intPort) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim oServeur As Process = Process.Start(oInfo)
        Dim sbSortie As New Text.StringBuilder
        ' OutputDataReceived runs on another thread, hence the lock on the buffer; the final
        ' Nothing line at the end of the stream adds an empty line.
        AddHandler oServeur.OutputDataReceived, Sub(s, e)
                                                    SyncLock sbSortie
                                                        sbSortie.AppendLine(e.Data)
                                                    End SyncLock
                                                End Sub
        oServeur.BeginOutputReadLine()
        AttendrePort(p_intPort)
        Try
            p_Action()
            ' The pause lets the server print the message it received before it is killed.
            Threading.Thread.Sleep(500)
        Finally
            ' The server is killed even when p_Action throws, so no server outlives the test; the
            ' output is read only after it has exited.
            oServeur.Kill()
            oServeur.WaitForExit()
        End Try
        SyncLock sbSortie
            Return sbSortie.ToString()
        End SyncLock
    End Function

    <Fact>
    Public Sub TestMail_IsDelivered_AndFailsWhenTheServerIsStopped()
        Dim oBag As New claBag
        Dim intPort As Integer = PortLibre()
        Dim oMail As New claMailDataBackup(oBag) With {.AdresseExpediteur = "expediteur@rapports.example", .DestinataireA = "dest@exemple.fr",
                                                       .ServeurSMTP = "127.0.0.1", .PortServeurSMTP = intPort, .Titre_Sauvegarde = "Test envoi de mail", .Objet = "Sujet du test"}
        oMail.ChargeMessage("TestMail", True)
        Dim blnEnvoye As Boolean
        ' AvecServeurSMTP kills the server on return, so the second send below meets a closed port
        ' and must return False instead of throwing.
        Dim strRecu As String = AvecServeurSMTP(intPort, Sub() blnEnvoye = oMail.EnvoieMail())
        Assert.True(blnEnvoye)
        Assert.Contains("Subject: Sujet du test", strRecu)
        Assert.Contains("Test envoi de mail", strRecu)
        Assert.False(oMail.EnvoieMail())
    End Sub

    <Fact>
    Public Sub ReportMail_OnErrorOnly_SkipsASuccess_AndOtherwiseNamesTheBackupFiles()
        Dim oBag As New claBag
        oBag.Journal.ChargeJournal()
        Dim oConfig As claConfiguration = NouvelleConfiguration(e_Logiciels.ReflexClient, "reflexclient3")
        oConfig.Serveur = DemarrerSqlServer("reflexclient3", "doc_reflexclient3")
        oConfig.Enregistrement()
        oBag.Configurations = New claCollectionConfiguration
        Dim intPort As Integer = PortLibre()
        With oBag.Parametres
            .Envoie_Mail_Actif = True : .Envoie_Mail_Sur_Erreur = True : .Serveur_SMTP = "127.0.0.1" : .Port_Serveur_SMTP = intPort : .Liste_Destinataires = "dest@exemple.fr"
        End With
        ' Runs two backups while the server listens: configuration 1 succeeds and the unknown 42
        ' fails. With mail on error only, just the failure sends mail, hence a single Subject
        ' line, and the error event carries 42 as its category.
        Dim tabResultats(1) As Boolean
        Dim strRecu As String = AvecServeurSMTP(intPort, Sub()
                                                             tabResultats(0) = oBag.Sauvegarde(oConfig.Identifiant, False, "")
                                                             tabResultats(1) = oBag.Sauvegarde(42, False, "")
                                                         End Sub)
        Assert.Equal({True, False}, tabResultats)
        Assert.Single(Text.RegularExpressions.Regex.Matches(strRecu, "^Subject:", Text.RegularExpressions.RegexOptions.Multiline))
        Dim r As DataRow = oBag.Journal.Journal.Tables("Evenements").Select("Niveau = " & CInt(e_NiveauLog.Erreur)).Single()
        Assert.Equal(42, CInt(r("Id_Categorie")))

        ' With mail on every backup, a success now sends a report.
        oBag.Parametres.Envoie_Mail_Sur_Erreur = False
        strRecu = AvecServeurSMTP(intPort, Sub() oBag.Sauvegarde(oConfig.Identifiant, False, ""))
        ' The body arrives in base64: lines made only of base64 characters are joined and decoded
        ' as UTF-8.
        Dim strCorps As String = Text.Encoding.UTF8.GetString(Convert.FromBase64String(String.Concat(
            Text.RegularExpressions.Regex.Matches(strRecu, "^[A-Za-z0-9+/]+=*$", Text.RegularExpressions.RegexOptions.Multiline).Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Value))))
        Assert.Contains("Config.01.reflexclient3.job.", strCorps)
        ' The report names the job files of both the base and its Doc_ base, and leaves no "[["
        ' placeholder unreplaced.
        Assert.Contains("Config.01.Doc_reflexclient3.job.", strCorps)
        Assert.DoesNotContain("[[", strCorps)
        Dim oCondition As Reflection.MethodInfo = GetType(claMailDataBackup).GetMethod("TestCondition", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' TestCondition with "!REFLEXCLIENT" is False for this ReflexClient configuration.
        Assert.False(CBool(oCondition.Invoke(New claMailDataBackup(oBag, oConfig), {"!REFLEXCLIENT"})))
    End Sub

    ''' <summary>
    ''' Starts the SQL Server stand-in on a free loopback port over a fresh data folder holding p_Bases,
    ''' and returns the server name to connect to.
    ''' </summary>
    Private Function DemarrerSqlServer(ParamArray p_Bases() As String) As String
        ' Each base becomes an .mdf file holding "contenu de <name>"; the backup tests look for
        ' that text inside the .bak files.
        _strDonneesSql = Path.Combine(Path.GetTempPath(), "melsario-tests-sql")
        If Directory.Exists(_strDonneesSql) Then Directory.Delete(_strDonneesSql, True)
        Directory.CreateDirectory(_strDonneesSql)
        For Each strBase As String In p_Bases
            File.WriteAllText(Path.Combine(_strDonneesSql, strBase & ".mdf"), "contenu de " & strBase)
        Next
        Dim intPort As Integer = PortLibre()
        Dim strExe As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(MelsaRioTests).Assembly.Location), "../../../../../stubs/SqlServer/bin/Release/net48/SqlServerStandIn.exe"))
        If Not File.Exists(strExe) Then strExe = strExe.Replace("/Release/", "/Debug/")
        _oServeurSql = Process.Start(New ProcessStartInfo("mono", """" & strExe & """ --data """ & _strDonneesSql & """ --port " & intPort & " --browser-port " & PortLibre()) With {.UseShellExecute = False})
        AttendrePort(intPort)
        ' "host,port" is the SQL Server syntax for connecting to a given TCP port.
        Return "localhost," & intPort
    End Function

    Private _oServeurSql As Process
    Private _strDonneesSql As String

    Public Sub Dispose() Implements IDisposable.Dispose
        If _oServeurSql IsNot Nothing AndAlso Not _oServeurSql.HasExited Then _oServeurSql.Kill()
    End Sub

    <Fact>
    Public Sub Databases_OfTheSoftwareAreListed_InTheirNumberOrder()
        ' Only names of the chosen software are listed, ordered by their number, so reflexclient3
        ' comes before reflexclient12 even though text order would put "12" first. Doc_, Tfs_Main
        ' and autre are left out.
        Dim strServeur As String = DemarrerSqlServer("FICH01", "reflexclient12", "reflexclient3", "doc_reflexclient3", "directplanning07", "Tfs_Main", "autre")
        Dim oInstance As New claInstanceSQLSERVER With {.NomServeur = strServeur}
        Dim lst = New claCollectionBasesSQLSERVER(oInstance, e_Logiciels.ReflexClient).ListeBases
        Assert.Equal({"reflexclient3", "reflexclient12"}, lst.Select(Function(b) b.Nom_Base))
        Assert.Equal({"FICH01"}, New claCollectionBasesSQLSERVER(oInstance, e_Logiciels.Prosper).ListeBases.Select(Function(b) b.Nom_Base))
        ' ReflexClient 2.6 and DirectPlanning log on with the placeholders of this class, not those of claSauvegarde.
        Assert.Equal({"reflexclient3", "reflexclient12"}, New claCollectionBasesSQLSERVER(oInstance, e_Logiciels.ReflexClient26).ListeBases.Select(Function(b) b.Nom_Base))
        Assert.Equal({"directplanning07"}, New claCollectionBasesSQLSERVER(oInstance, e_Logiciels.DirectPlanning).ListeBases.Select(Function(b) b.Nom_Base))
    End Sub

    <Fact>
    Public Sub Backup_WritesTheJobFiles_KeepsTheConfiguredNumber_AndFailsForAMissingBase()
        Dim oBag As New claBag
        oBag.Journal.ChargeJournal()
        Dim strServeur As String = DemarrerSqlServer("reflexclient3", "doc_reflexclient3")
        Dim strDestination As String = _strDonneesSql & "-dest"
        If Directory.Exists(strDestination) Then Directory.Delete(strDestination, True)
        Directory.CreateDirectory(strDestination)
        Dim oConfig As claConfiguration = NouvelleConfiguration(e_Logiciels.ReflexClient, "reflexclient3")
        oConfig.Serveur = strServeur
        oConfig.Repertoire_Destination = strDestination
        oConfig.Nombre_Sauvegarde_Concervee = 2
        oConfig.Enregistrement()
        oBag.Configurations = New claCollectionConfiguration

        ' Two job runs are separated by more than a second, so the runs start in different
        ' seconds.
        For i As Integer = 1 To 2
            Assert.True(oBag.Sauvegarde(oConfig.Identifiant, False, ""))
            Threading.Thread.Sleep(1100)
        Next
        ' A backup object given its configuration a second time.
        Dim oSauvegarde As New claSauvegarde(oBag, oConfig)
        ' A backup object whose configuration is set again must still work; this is the third run.
        oSauvegarde.Configuration = oConfig
        Assert.True(oSauvegarde.Sauvegarde())
        Dim tabJobs As String() = Directory.GetFiles(strDestination, "Config.01.reflexclient3.job.*.bak")
        ' Three runs with 2 copies kept leave two job files for the base and two for its Doc_
        ' base.
        Assert.Equal(2, tabJobs.Length)
        Assert.Contains("contenu de reflexclient3", File.ReadAllText(tabJobs(0)))
        Assert.Equal(2, Directory.GetFiles(strDestination, "Config.01.Doc_reflexclient3.job.*.bak").Length)

        ' An immediate backup to a given folder writes one "instant" file.
        Assert.True(oBag.Sauvegarde(oConfig.Identifiant, True, strDestination))
        Assert.Single(Directory.GetFiles(strDestination, "Config.01.reflexclient3.instant.*.bak"))

        ' Once the base's file is removed the backup fails, and the journal keeps the server's
        ' "does not exist" message.
        File.Delete(Path.Combine(_strDonneesSql, "reflexclient3.mdf"))
        Assert.False(oBag.Sauvegarde(oConfig.Identifiant, False, ""))
        Dim tbl As DataTable = oBag.Journal.Journal.Tables("Evenements")
        Assert.Contains(tbl.Rows.Cast(Of DataRow)(), Function(r) CStr(r("Description")).Contains("reflexclient3' does not exist"))
    End Sub

    ''' <summary>
    ''' Controls declared WithEvents are properties in Visual Basic, so GetProperty finds them by
    ''' name; an unknown name gives Nothing, and GetValue then throws a NullReferenceException.
    ''' </summary>
    Private Shared Function Membre(ByVal p_Objet As Object, ByVal p_strNom As String) As Object
        Return p_Objet.GetType().GetProperty(p_strNom, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(p_Objet)
    End Function

    <Fact>
    Public Sub Password_MatchingBoxesGiveOK_AndABareAccountLogsOnInItsDomain()
        Dim oBag As New claBag
        oBag.TermineChargement()
        Using frm As New frm_Password(oBag)
            ' ShowDialog blocks until the form closes, so the boxes are filled and Valider clicked
            ' from the Shown event.
            AddHandler frm.Shown, Sub()
                                      CType(Membre(frm, "txt_MotdePasse"), VSTextBox).BoxText = "secret"
                                      CType(Membre(frm, "txt_ConfirmePass"), VSTextBox).BoxText = "secret"
                                      CType(Membre(frm, "btn_Valider"), Button).PerformClick()
                                  End Sub
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
            Assert.Equal("secret", frm.Password)
        End Using
        Using frm As New frm_DetailConfiguration(oBag)
            frm.Formulaire_Configurer(e_ModeSaisie.Creation, 0)
            CType(Membre(frm, "txt_Compte"), VSTextBox).Text = "user"
            Dim oControle As Reflection.MethodInfo = frm.GetType().GetMethod("f_ControleNomUtilisateur", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' A bare "user" is accepted because the accounts file written in New holds it with an
            ' empty password, and the box then shows the domain before it.
            Assert.True(CBool(oControle.Invoke(frm, {"", True})))
            Assert.Equal(Environment.UserDomainName & "\user", CType(Membre(frm, "txt_Compte"), VSTextBox).Text)
        End Using
    End Sub

    ''' <summary>
    ''' Runs p_Action while a timer closes each message box it opens, and returns their titles.
    ''' </summary>
    Private Shared Function FermeMessages(ByVal p_Action As Action) As List(Of String)
        Dim lstTitres As New List(Of String)
        ' The Windows Forms timer ticks on this thread while the message box's modal loop runs
        ' inside p_Action. Each tick closes every open message box, found by its form type name,
        ' and keeps its title. The form list is copied first because closing a form changes
        ' OpenForms.
        Using oMinuterie As New Timer With {.Interval = 100}
            AddHandler oMinuterie.Tick, Sub()
                                            For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                If oForm.GetType().Name = "MessageBoxForm" Then
                                                    lstTitres.Add(oForm.Text)
                                                    oForm.Close()
                                                End If
                                            Next
                                        End Sub
            oMinuterie.Start()
            p_Action()
        End Using
        Return lstTitres
    End Function

    ''' <summary>
    ''' Opens the detail window on configuration p_intId in mode p_Mode as the main window does,
    ''' lets p_Saisie fill it, puts FICH01 in its base list as the server would list it, and
    ''' clicks Valider. The main window then reads the configurations again.
    ''' </summary>
    Private Shared Function Detail(ByVal oBag As claBag, ByVal p_Mode As e_ModeSaisie, ByVal p_intId As Integer, Optional ByVal p_Saisie As Action(Of frm_DetailConfiguration) = Nothing) As List(Of String)
        Using frm As New frm_DetailConfiguration(oBag)
            ' For a deletion the window is first loaded in consultation mode on the same
            ' configuration, then set to deletion.
            If p_Mode = e_ModeSaisie.Suppression Then frm.Formulaire_Configurer(e_ModeSaisie.Consultation, p_intId)
            frm.Formulaire_Configurer(p_Mode, p_intId)
            frm.Show()
            If p_Saisie IsNot Nothing Then p_Saisie(frm)
            Dim cboBases As VSComboBox = CType(Membre(frm, "cbo_ListeBases"), VSComboBox)
            ' The base list is replaced after p_Saisie, so the user steps cannot overwrite the
            ' FICH01 choice.
            cboBases.DataSource = New List(Of claBaseSQLSERVER) From {New claBaseSQLSERVER("FICH01")}
            cboBases.DisplayMember = "Nom_Base"
            cboBases.SelectedIndex = 0
            ' The titles of the messages raised by Valider are the result; an empty list means the
            ' input was accepted.
            Detail = FermeMessages(AddressOf CType(Membre(frm, "btn_Valider"), Button).PerformClick)
        End Using
        oBag.Configurations = New claCollectionConfiguration
    End Function

    <Fact>
    Public Sub DetailWindow_CreatesDuplicatesShowsAndDeletes_WithTheirTasksAndJournal()
        Dim oBag As New claBag
        oBag.Journal.ChargeJournal()
        oBag.TermineChargement()
        ' The Id equals the current count, so the local machine becomes the last server, which the
        ' creation step selects.
        oBag.InstancesSQL.AddInstance(New claInstanceSQLSERVER With {.NomServeur = Environment.MachineName, .Id = oBag.InstancesSQL.Instances.Count})
        Dim strDestination As String = Path.GetTempPath()
        Assert.Empty(Detail(oBag, e_ModeSaisie.Creation, 0, Sub(frm)
                                                                 CType(Membre(frm, "cbo_ListeLogiciel"), VSComboBox).SelectedIndex = 1
                                                                 Dim cboServeurs As VSComboBox = CType(Membre(frm, "cbo_ListeServeurs"), VSComboBox)
                                                                 cboServeurs.SelectedIndex = cboServeurs.Items.Count - 1
                                                                 CType(Membre(frm, "chk_Planif_Lundi"), VSCheckBox).Checked = True
                                                                 CType(Membre(frm, "txt_Compte"), VSTextBox).BoxText = "user"
                                                                 CType(Membre(frm, "txt_Repertoire_Destination"), VSTextBox).BoxText = strDestination
                                                             End Sub))
        ' The creation saved configuration 01, registered its task with "/config:1", and logged
        ' one creation event under category 1.
        Assert.True(File.Exists(Path.Combine(_strDonnees, "MelsaRio.Config.01.xml")))
        Assert.Equal("/config:1", oBag.Planification.getTache(1).Ligne_Commande)
        Dim tbl As DataTable = oBag.Journal.Journal.Tables("Evenements")
        Assert.Single(tbl.Select("Id_Categorie = 1 AND Description = 'Création de la configuration'"))

        Assert.Empty(Detail(oBag, e_ModeSaisie.Duplication, 1))
        ' The copy's description ends with "(Copie) ", trailing space included. NomConfiguration
        ' gives "02 : " plus the description, and an empty string for a configuration that does
        ' not exist.
        Assert.EndsWith("(Copie) ", oBag.Configurations(2).Description)
        Assert.Equal({"02 : " & oBag.Configurations(2).Description, ""}, {oBag.Configurations.NomConfiguration(2), oBag.Configurations.NomConfiguration(3)})
        Assert.NotNull(oBag.Planification.getTache(2))

        Assert.Empty(Detail(oBag, e_ModeSaisie.Suppression, 1))
        ' Deleting configuration 1 removes its file and its task, leaves no backup-section event
        ' under category 1, and logs the deletion message twice.
        Assert.False(File.Exists(Path.Combine(_strDonnees, "MelsaRio.Config.01.xml")))
        Assert.Null(oBag.Planification.getTache(1))
        Assert.Empty(tbl.Select("Id_Categorie = 1 AND Id_Section = " & CInt(e_SectionsLogs.Sauvegarde)))
        Assert.Equal(2, tbl.Select("Description = 'Suppression de la configuration : 01'").Length)

        ' Configuration 2 now stands first in the list: it is found by its identifier.
        Using frm As New frm_DetailConfiguration(oBag)
            frm.Formulaire_Configurer(e_ModeSaisie.Consultation, 2)
            Assert.Equal(oBag.Configurations(2).Description, CType(Membre(frm, "txt_Description"), VSTextBox).Text)
        End Using
    End Sub

    <Fact>
    Public Sub RunNow_StartsTheProgramThroughItsTask_AndReportsItsExitCode()
        Dim oConfig As claConfiguration = NouvelleConfiguration(e_Logiciels.Prosper, "FICH01")
        oConfig.Serveur = DemarrerSqlServer("FICH01")
        oConfig.Repertoire_Destination = _strDonneesSql
        oConfig.Enregistrement()
        ' The copy gives the program started by the task the configuration, from the folder it
        ' reads.
        File.Copy(Path.Combine(_strDonnees, "MelsaRio.Config.01.xml"), Path.Combine(_strProgramme, "MelsaRio.Config.01.xml"))
        Dim oBag As New claBag
        oBag.Journal.ChargeJournal()
        oBag.TermineChargement()
        oBag.Planification.AjouterTache(oConfig, oConfig.Compte, "")
        Using frm As New frm_DetailConfiguration(oBag)
            frm.Formulaire_Configurer(e_ModeSaisie.Consultation, oConfig.Identifiant)
            frm.Show()
            Assert.Equal({"Exécution de sauvegarde"}, FermeMessages(AddressOf CType(Membre(frm, "btn_ExecutionTache"), Button).PerformClick))
        End Using
        Dim t As Tache = oBag.Planification.getTache(oConfig.Identifiant)
        Assert.Equal({267008, 0}, {t.Etat, t.Code_Sortie})
        Assert.Contains("contenu de FICH01", File.ReadAllText(Directory.GetFiles(_strDonneesSql, "Config.01.FICH01.job.*.bak").Single()))
        Assert.Single(oBag.Journal.Journal.Tables("Evenements").Select("Niveau = " & CInt(e_NiveauLog.Succes)))

        ' The task removed while the window shows it: the run reports nothing more.
        Using frm As New frm_DetailConfiguration(oBag)
            frm.Formulaire_Configurer(e_ModeSaisie.Consultation, oConfig.Identifiant)
            frm.Show()
            ' The task is deleted after the window has loaded it, so the click shows no message at
            ' all.
            oBag.Planification.SupprimerTache(oConfig)
            Assert.Empty(FermeMessages(AddressOf CType(Membre(frm, "btn_ExecutionTache"), Button).PerformClick))
        End Using
    End Sub

    <Fact>
    Public Sub CommandLine_RefusesABadArgument_AndFailsAMissingConfiguration()
        Dim strExe As String = Path.Combine(Path.GetDirectoryName(GetType(claBag).Assembly.Location), "MelsaRio.exe")
        ' "/configuration" is refused with exit code 1, and "/config:99", a configuration that
        ' does not exist, with exit code 2.
        For Each oCas In {New With {.Argument = "/configuration", .Code = 1}, New With {.Argument = "/config:99", .Code = 2}}
            Dim oInfo As New ProcessStartInfo("mono", """" & strExe & """ " & oCas.Argument) With {.UseShellExecute = False}
            Using p As Process = Process.Start(oInfo)
                p.WaitForExit()
                Assert.Equal(oCas.Code, p.ExitCode)
            End Using
        Next
    End Sub

End Class
