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

    Private ReadOnly _strDonnees As String = claXmlIniManager.Get_CommonAppData_Path()

    Public Sub New()
        For Each strFichier As String In Directory.GetFiles(_strDonnees)
            File.Delete(strFichier)
        Next
        Dim strJournal As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Example Vendor\MelsaRio"
        If Directory.Exists(strJournal) Then
            For Each strFichier As String In Directory.GetFiles(strJournal, "MelsaRio*.log")
                File.Delete(strFichier)
            Next
        End If
        Dim strTaches As String = Path.Combine(Path.GetTempPath(), "melsario-tests-tasks")
        If Directory.Exists(strTaches) Then Directory.Delete(strTaches, True)
        Environment.SetEnvironmentVariable("MELSARIO_TASKS", strTaches)
    End Sub

    Private Shared Function NouvelleConfiguration(ByVal p_Logiciel As e_Logiciels, ByVal p_strBase As String) As claConfiguration
        Return New claConfiguration With {.Description = "Test " & p_strBase, .Logiciel = p_Logiciel, .Serveur = "SRV\INST", .Base = p_strBase,
                                          .Repertoire_Destination = Path.GetTempPath(), .Nombre_Sauvegarde_Concervee = 3, .Planification_Active = True,
                                          .Heure_Planification = #1/1/2000 10:30:00 PM#, .Compte = "DOM\user",
                                          .Jours_Planification = Declencheur.Jours.Lundi Or Declencheur.Jours.Jeudi}
    End Function

    <Fact>
    Public Sub Start_LogsItsEvents_AndTheJournalKeepsThemForTheNextRun()
        Dim oBag As New claBag
        oBag.Journal.ChargeJournal()
        oBag.Journal.Ajoute_Evenement(1, "Démarrage de l'application")
        Dim frm As New frm_Main(oBag)
        frm.Formulaire_Configurer()
        frm.Dispose()
        oBag.Journal.Sauvegarde()

        Dim oSuivant As New claBag
        oSuivant.Journal.ChargeJournal()
        Dim tbl As DataTable = oSuivant.Journal.Journal.Tables("Evenements")
        Assert.Equal(1, tbl.Rows.Count)
        Assert.Equal("Démarrage de l'application", tbl.Rows(0)("Description"))
        Assert.Equal({CShort(e_SectionsLogs.Application), CShort(e_SectionsLogs.Sauvegarde)}, oSuivant.Journal.Sections.Keys)
    End Sub

    <Fact>
    Public Sub Journal_PurgeDeletesEventsOlderThanTwelveMonths_AndEraseEmptiesIt()
        Dim oBag As New claBag
        oBag.Journal.ChargeJournal()
        Dim tbl As dsJournal.EvenementsDataTable = CType(oBag.Journal.Journal, dsJournal).Evenements
        For Each dte As Date In {Today.AddMonths(-14), Today.AddDays(-20)}
            Dim r As dsJournal.EvenementsRow = tbl.NewEvenementsRow()
            r.Id_Section = 1 : r.Id_Categorie = 0 : r.Niveau = e_NiveauLog.Evenement : r.Description = dte.ToString : r.DateHeure = dte
            tbl.AddEvenementsRow(r)
        Next
        oBag.Journal.Purge()
        Assert.Equal(1, tbl.Select("", "", DataViewRowState.CurrentRows).Length)
        Assert.True(oBag.Journal.Efface_Journal())
        Assert.Equal(0, oBag.Journal.Journal.Tables("Evenements").Rows.Count)
    End Sub

    <Fact>
    Public Sub Configurations_TakeTheNextIdentifier_AreReloaded_AndDeleted()
        Dim oPremiere As claConfiguration = NouvelleConfiguration(e_Logiciels.Prosper, "FICH01")
        Assert.Equal(-1, oPremiere.Identifiant)
        oPremiere.Enregistrement()
        Dim oCopie As New claConfiguration(oPremiere)
        oCopie.Enregistrement()
        Assert.Equal({1, 2}, {oPremiere.Identifiant, oCopie.Identifiant})
        Assert.False(oPremiere.Suppression())
        Dim oTroisieme As claConfiguration = NouvelleConfiguration(e_Logiciels.ReflexClient, "reflexclient3")
        oTroisieme.Enregistrement()
        Assert.Equal(3, oTroisieme.Identifiant)

        Dim col As New claCollectionConfiguration
        Assert.Equal(2, col.Count)
        Assert.Null(col(1))
        Assert.Equal("reflexclient3", col(3).Base)
        Assert.Equal(Declencheur.Jours.Lundi Or Declencheur.Jours.Jeudi, col(3).Jours_Planification)
        Assert.Equal(2, col.Filtre_Active().Count)
    End Sub

    <Fact>
    Public Sub Preferences_AreSavedAndReadBack()
        Dim oParametres As New claParametres With {.Serveur_SMTP = "localhost", .Port_Serveur_SMTP = 2525, .Liste_Destinataires = "a@exemple.fr",
                                                   .Envoie_Mail_Actif = True, .Envoie_Mail_Sur_Erreur = True, .Langue = "en"}
        Assert.True(oParametres.Sauvegarder())
        Dim oRelu As New claParametres
        Assert.Equal({"localhost", "a@exemple.fr", "en"}, {oRelu.Serveur_SMTP, oRelu.Liste_Destinataires, oRelu.Langue})
        Assert.Equal(2525, oRelu.Port_Serveur_SMTP)
        Assert.True(oRelu.Envoie_Mail_Sur_Erreur)
    End Sub

    <Fact>
    Public Sub Localisation_FollowsTheLanguage_AndFillsValues()
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            Dim oBag As New claBag
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("fr-FR")
            Assert.Equal("Configuration : 07", oBag.Localisation.GetText(0, "_#0089", "?", "07"))
            Assert.Equal("Mardi", oBag.getTextEnumeration(e_Jours.Mardi))
            Assert.Equal("Ma", oBag.getTextEnumeration(e_Jours.Mardi, True))
            Assert.Equal("défaut %1", oBag.Localisation.GetText(0, "_#9999", "défaut %1"))
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en")
            Assert.Equal("Configuration: 07", oBag.Localisation.GetText(0, "_#0089", "?", "07"))
            Assert.Equal("en", oBag.Localisation.ReadLanguage())
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = oCulture
        End Try
    End Sub

    <Fact>
    Public Sub Tasks_AreRegistered_Replaced_AndRemoved()
        Dim oPlanif As New claPlanificationTache
        Dim oConfig As claConfiguration = NouvelleConfiguration(e_Logiciels.Prosper, "FICH02")
        oConfig.Enregistrement()
        Assert.True(oPlanif.AjouterTache(oConfig, "DOM\user", "secret"))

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
        Assert.True(oPlanif.ModifierTache(oConfig, "DOM\user", "secret"))
        t = oPlanif.getTache(oConfig.Identifiant)
        Assert.Equal(Tache.TaskFlags.TASK_FLAG_DISABLED Or Tache.TaskFlags.TASK_FLAG_RUN_ONLY_IF_LOGGED_ON, t.Flags)
        Assert.Equal(267010, t.Etat)
        Assert.Equal(1, t.Declencheurs.Count)

        Assert.True(oPlanif.SupprimerTache(oConfig))
        Assert.Null(oPlanif.getTache(oConfig.Identifiant))
        Assert.False(oPlanif.SupprimerTache(oConfig))
        Assert.Empty(oPlanif.GetListeTache())
    End Sub

    <Fact>
    Public Sub RunningATask_RecordsTheProgramsExitCode()
        Dim colTaches As New CollectionTache
        Dim t As Tache = colTaches.Add("MelsaRio_Essai")
        t.Repertoire_Travail = "/bin"
        t.Nom_Application = "sh"
        t.Ligne_Commande = "-c ""exit 3"""
        t.Save()
        t = colTaches.Item("MelsaRio_Essai")
        t.Run()
        Assert.Equal(267009, t.Etat)
        Dim dteFin As Date = Now.AddSeconds(20)
        Do While colTaches.Item("MelsaRio_Essai").Etat = 267009 AndAlso Now < dteFin
            Threading.Thread.Sleep(100)
        Loop
        t = colTaches.Item("MelsaRio_Essai")
        Assert.Equal(267008, t.Etat)
        Assert.Equal(3, t.Code_Sortie)
    End Sub

    <Fact>
    Public Sub ReportMail_FillsFields_AndKeepsConditionalParts()
        Dim oBag As New claBag
        Dim oConfig As claConfiguration = NouvelleConfiguration(e_Logiciels.ReflexClient, "reflexclient3")
        Dim oMail As New claMailDataBackup(oBag, oConfig) With {.NomFichier = "Config.01.a&b.bak", .NomFichierDoc = "Config.01.Doc_x.bak", .Titre_Sauvegarde = "Titre"}
        Assert.True(oMail.ChargeMessage("RapportSauvegarde", True))
        Assert.Contains("Config.01.a&amp;b.bak", oMail.Message)
        Assert.Contains("Config.01.Doc_x.bak", oMail.Message)
        Assert.Contains("reflexclient3", oMail.Message)
        Assert.DoesNotContain("[[", oMail.Message)

        oConfig.Logiciel = e_Logiciels.Prosper
        oMail.ChargeMessage("RapportSauvegarde", True)
        Assert.DoesNotContain("Config.01.Doc_x.bak", oMail.Message)
        Assert.False(oMail.ChargeMessage("Inconnu", True))
    End Sub

    ''' <summary>
    ''' Waits, 10 seconds at most, until a server accepts connections on loopback port p_intPort.
    ''' </summary>
    Private Shared Sub AttendrePort(ByVal p_intPort As Integer)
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
        Dim oInfo As New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" & p_intPort) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim oServeur As Process = Process.Start(oInfo)
        Dim sbSortie As New Text.StringBuilder
        AddHandler oServeur.OutputDataReceived, Sub(s, e)
                                                    SyncLock sbSortie
                                                        sbSortie.AppendLine(e.Data)
                                                    End SyncLock
                                                End Sub
        oServeur.BeginOutputReadLine()
        AttendrePort(p_intPort)
        Try
            p_Action()
            Threading.Thread.Sleep(500)
        Finally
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
        Dim strRecu As String = AvecServeurSMTP(intPort, Sub() blnEnvoye = oMail.EnvoieMail())
        Assert.True(blnEnvoye)
        Assert.Contains("Subject: Sujet du test", strRecu)
        Assert.Contains("Test envoi de mail", strRecu)
        Assert.False(oMail.EnvoieMail())
    End Sub

    <Fact>
    Public Sub FailedBackup_ReturnsFalse_LogsIt_AndMailsOnlyOnError()
        Dim oBag As New claBag
        Dim intPort As Integer = PortLibre()
        oBag.Parametres = New claParametres With {.Envoie_Mail_Actif = True, .Envoie_Mail_Sur_Erreur = True, .Serveur_SMTP = "127.0.0.1",
                                                  .Port_Serveur_SMTP = intPort, .Liste_Destinataires = "dest@exemple.fr"}
        oBag.Journal.ChargeJournal()
        Dim blnResultat As Boolean = True
        Dim strRecu As String = AvecServeurSMTP(intPort, Sub() blnResultat = oBag.Sauvegarde(42, False, ""))
        Assert.False(blnResultat)
        Assert.Contains("dest@exemple.fr", strRecu)
        Dim r As DataRow = oBag.Journal.Journal.Tables("Evenements").Rows(0)
        Assert.Equal(CInt(e_NiveauLog.Erreur), CInt(r("Niveau")))
        Assert.Equal(42, CInt(r("Id_Categorie")))
    End Sub

    ''' <summary>
    ''' Starts the SQL Server stand-in on a free loopback port over a fresh data folder holding p_Bases,
    ''' and returns the server name to connect to.
    ''' </summary>
    Private Function DemarrerSqlServer(ParamArray p_Bases() As String) As String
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
        Return "localhost," & intPort
    End Function

    Private _oServeurSql As Process
    Private _strDonneesSql As String

    Public Sub Dispose() Implements IDisposable.Dispose
        If _oServeurSql IsNot Nothing AndAlso Not _oServeurSql.HasExited Then _oServeurSql.Kill()
    End Sub

    <Fact>
    Public Sub Databases_OfTheSoftwareAreListed_InTheirNumberOrder()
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

        For i As Integer = 1 To 3
            Assert.True(oBag.Sauvegarde(oConfig.Identifiant, False, ""))
            Threading.Thread.Sleep(1100)
        Next
        Dim tabJobs As String() = Directory.GetFiles(strDestination, "Config.01.reflexclient3.job.*.bak")
        Assert.Equal(2, tabJobs.Length)
        Assert.Contains("contenu de reflexclient3", File.ReadAllText(tabJobs(0)))
        Assert.Equal(2, Directory.GetFiles(strDestination, "Config.01.Doc_reflexclient3.job.*.bak").Length)

        Assert.True(oBag.Sauvegarde(oConfig.Identifiant, True, strDestination))
        Assert.Single(Directory.GetFiles(strDestination, "Config.01.reflexclient3.instant.*.bak"))

        File.Delete(Path.Combine(_strDonneesSql, "reflexclient3.mdf"))
        Assert.False(oBag.Sauvegarde(oConfig.Identifiant, False, ""))
        Dim tbl As DataTable = oBag.Journal.Journal.Tables("Evenements")
        Assert.Contains(tbl.Rows.Cast(Of DataRow)(), Function(r) CStr(r("Description")).Contains("reflexclient3' does not exist"))
    End Sub

    Private Shared Function Membre(ByVal p_Objet As Object, ByVal p_strNom As String) As Object
        Return p_Objet.GetType().GetProperty(p_strNom, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(p_Objet)
    End Function

    <Fact>
    Public Sub Password_MatchingBoxesGiveOK_AndABareAccountLogsOnInItsDomain()
        Dim strComptes As String = Path.Combine(Path.GetTempPath(), "melsario-tests-accounts")
        File.WriteAllText(strComptes, Environment.UserDomainName & "\user:" & vbLf)
        Environment.SetEnvironmentVariable("MELSARIO_ACCOUNTS", strComptes)
        Dim oBag As New claBag
        oBag.TermineChargement()
        Using frm As New frm_Password(oBag)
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
            Assert.True(CBool(oControle.Invoke(frm, {"", True})))
            Assert.Equal(Environment.UserDomainName & "\user", CType(Membre(frm, "txt_Compte"), VSTextBox).Text)
        End Using
    End Sub

    <Fact>
    Public Sub MainWindow_IsEnabledAgain_WhenTheDetailWindowIsCancelled()
        Dim oBag As New claBag
        oBag.TermineChargement()
        Using frm As New frm_Main(oBag)
            frm.Formulaire_Configurer()
            Dim oMinuterie As New Timer With {.Interval = 200}
            AddHandler oMinuterie.Tick, Sub()
                                            For Each oForm As Form In Application.OpenForms
                                                If TypeOf oForm Is frm_DetailConfiguration AndAlso oForm.Visible Then CType(Membre(oForm, "btn_Annuler"), Button).PerformClick()
                                            Next
                                        End Sub
            Dim blnActive As Boolean = False
            AddHandler frm.Shown, Sub()
                                      oMinuterie.Start()
                                      frm.GetType().GetMethod("f_Detail", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {e_ModeSaisie.Creation})
                                      oMinuterie.Stop()
                                      blnActive = frm.Enabled
                                      frm.Enabled = True
                                      frm.Close()
                                  End Sub
            Application.Run(frm)
            Assert.True(blnActive)
        End Using
    End Sub

    <Fact>
    Public Sub CommandLine_RefusesABadArgument_AndFailsAMissingConfiguration()
        Dim strExe As String = Path.Combine(Path.GetDirectoryName(GetType(claBag).Assembly.Location), "MelsaRio.exe")
        For Each oCas In {New With {.Argument = "/configuration", .Code = 1}, New With {.Argument = "/config:99", .Code = 2}}
            Dim oInfo As New ProcessStartInfo("mono", """" & strExe & """ " & oCas.Argument) With {.UseShellExecute = False}
            Using p As Process = Process.Start(oInfo)
                p.WaitForExit()
                Assert.Equal(oCas.Code, p.ExitCode)
            End Using
        Next
    End Sub

End Class
