''' <summary>
''' Edits one backup configuration in a dialog that is hidden rather than closed, so a single
''' instance can be reused. The constructor takes the shared claBag and fills the captions and
''' lists. Formulaire_Configurer must then be called with a mode and an identifier. It picks or
''' creates _ConfigurationCourante and copies it into the controls through the f_Positionne_*
''' methods, while _blnInitialise mutes most change handlers. User edits set _blnModification and
''' disable immediate execution until the next load. On Valider, or on a confirmed save when
''' cancelling, Controler_Configuration checks the fields and a Windows logon; the f_Lecture_*
''' methods then write the controls back, and the configuration is stored, journalled and given to
''' _oBag.Planification, or deleted in Suppression mode.
''' </summary>
Public Class frm_DetailConfiguration
    ''' <summary>
    ''' Chosen by Formulaire_Configurer. Configuration_Valider branches on it to save, delete or do
    ''' nothing, and Configuration_Sauver uses it to choose between adding a new scheduled task and
    ''' modifying the existing one.
    ''' </summary>
    Private _ModeSaisie As Enumerations.e_ModeSaisie
    ''' <summary>
    ''' Shared context received in the constructor. It supplies localisation, the configuration
    ''' collection, the SQL instance list, the scheduler, the journal and the global parameters to
    ''' the methods here, so it must be set before Formulaire_Initialiser runs.
    ''' </summary>
    Private _oBag As claBag
    ''' <summary>
    ''' Configuration being shown and edited. Configuration_Charger copies it into the controls. The
    ''' controls are written back into it only by the f_Lecture_* calls in Configuration_Sauver,
    ''' except the password, which btn_Password_Click stores in it at once.
    ''' </summary>
    Private _ConfigurationCourante As claConfiguration
    Private _strPasse As String
    ''' <summary>
    ''' True only while Configuration_Charger fills the controls. The guarded change handlers return
    ''' early while it is set, so loading neither marks the form modified nor disables immediate
    ''' execution.
    ''' </summary>
    Private _blnInitialise As Boolean
    ''' <summary>
    ''' Set True after each load and cleared whenever the account text changes outside loading.
    ''' </summary>
    Private _CompteValide As Boolean
    ''' <summary>
    ''' Dirty flag raised by user edits and reset by Configuration_Charger.
    ''' Formulaire_Annuler_Saisie offers to save only while it is True.
    ''' </summary>
    Private _blnModification As Boolean
    ''' <summary>
    ''' Windows logon API used by f_ControleNomUtilisateur to test an account and password. Auto
    ''' lets the marshaller choose the character set. It returns True on success and hands back a
    ''' logon token in phToken.
    ''' </summary>
    Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As String,
        ByVal lpszDomain As String, ByVal lpszPassword As String,
        ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer,
        ByRef phToken As IntPtr) As Boolean

    ''' <summary>
    ''' The order matters: InitializeComponent creates the controls, _oBag is assigned next, and
    ''' only then can Formulaire_Initialiser localise the captions and fill the lists from it. The
    ''' form holds no configuration until Formulaire_Configurer is called.
    ''' </summary>
    Public Sub New(ByRef p_oBag As claBag)
        MyBase.New()

        'Cet appel est requis par le concepteur.
        InitializeComponent()
        _oBag = p_oBag

        'Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Formulaire_Initialiser()
    End Sub

    Public Sub Formulaire_Initialiser()
        Formulaire_Localiser()
        Formulaire_Charger_Liste()
        ' When the global parameter restricts execution to the logged-on user, no password is
        ' needed, so the password button starts disabled. f_Positionne_Planification later sets it
        ' again from the loaded configuration's own flag.
        If _oBag.Parametres.Execute_Tache_Si_Loguer Then
            btn_Password.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Call after construction and before showing the form. Each mode selects the configuration and
    ''' the window title, and Configuration_Charger copies the values into the controls. Server and
    ''' base lists are enabled here only in Duplication and Modification.
    ''' </summary>
    Public Sub Formulaire_Configurer(ByVal p_Mode As Enumerations.e_ModeSaisie, ByVal p_IdConfiguration As Integer)
        _ModeSaisie = p_Mode
        Select Case p_Mode
            Case Enumerations.e_ModeSaisie.Creation
                ' A new configuration starts with a placeholder description, the global
                ' run-if-logged-on setting and planning active. Its identifier decides how
                ' getNomFichierSauvegarde numbers the preview file name.
                _ConfigurationCourante = New claConfiguration
                _ConfigurationCourante.Description =
                    _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0138", "Configuration vide.")
                _ConfigurationCourante.ExecutionSiLoguer = _oBag.Parametres.Execute_Tache_Si_Loguer
                _ConfigurationCourante.Planification_Active = True
                Me.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0032", "Création d'une configuration")
                Configuration_Charger()
                ' Locked until the user picks a software with a positive value;
                ' cbo_ListeLogiciel_SelectedIndexChanged then enables both lists.
                cbo_ListeServeurs.Enabled = False
                cbo_ListeBases.Enabled = False
            Case Enumerations.e_ModeSaisie.Duplication
                ' The duplicate is built from the stored configuration and gets a localised
                ' suffix, so a source described as Paie becomes "Paie (Copie) " with the default
                ' text. Configuration_Sauver later adds it as a new entry.
                _ConfigurationCourante = New claConfiguration(_oBag.Configurations(p_IdConfiguration))
                _ConfigurationCourante.Description =
                    _ConfigurationCourante.Description &
                    _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0156", " (Copie) ")
                Me.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0032", "Création d'une configuration")
                Configuration_Charger()
                cbo_ListeServeurs.Enabled = True
                cbo_ListeBases.Enabled = True
            Case Enumerations.e_ModeSaisie.Consultation
                _ConfigurationCourante = _oBag.Configurations(p_IdConfiguration)
                ' Format pads the identifier to two digits, so identifier 7 gives the title Config
                ' #07 : Consultation with the default texts.
                Me.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0033", "Config") & " #" & Format(_ConfigurationCourante.Identifiant, "00") & " : " & _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0034", "Consultation")
                Configuration_Charger()
                cbo_ListeServeurs.Enabled = False
                cbo_ListeBases.Enabled = False

            Case Enumerations.e_ModeSaisie.Modification
                ' Taken from _oBag.Configurations by identifier. The combos are enabled only after
                ' Configuration_Charger has positioned them.
                _ConfigurationCourante = _oBag.Configurations(p_IdConfiguration)
                Configuration_Charger()
                cbo_ListeServeurs.Enabled = True
                cbo_ListeBases.Enabled = True
                Me.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0033", "Config") & " #" & Format(_ConfigurationCourante.Identifiant, "00") & " : " & _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0035", "Modification")
            Case Enumerations.e_ModeSaisie.Suppression
                ' This branch neither assigns nor loads _ConfigurationCourante and ignores
                ' p_IdConfiguration, so the configuration to delete must already be in place from
                ' an earlier call. Configuration_Valider then routes it to
                ' Configuration_Supprimer.
                Me.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0033", "Config") & " #" & Format(_ConfigurationCourante.Identifiant, "00") & " : " & _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0036", "Suppression")
        End Select
    End Sub

    ''' <summary>
    ''' Each caption comes from _oBag.Localisation.GetText with this form's class id and a key, with
    ''' the French text as the fallback. The day check boxes take their labels from the e_Jours
    ''' enumeration instead.
    ''' </summary>
    Private Sub Formulaire_Localiser()
        txt_Description.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0037", "Description")
        cbo_ListeBases.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0038", "Base")
        cbo_ListeLogiciel.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0039", "Logiciel")
        cbo_ListeServeurs.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0040", "Serveur/Instance")
        grp_Base_De_Donnees.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0041", "Base de données")
        grp_Destination.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0042", "Destination")
        grp_Planification.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0043", "Planification")
        txt_Repertoire_Destination.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0052", "Répertoire de sauvegarde")
        txt_Nb_Sauvegarde.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0053", "Nombre de sauvegardes à conserver")
        txt_Nom_Fichier_Sauvegarde.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0054", "Le fichier de sauvegarde sera nommé")
        txt_Heure.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0055", "Heure")
        chk_Planif_Active.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0056", "Planification Active")
        chk_Planif_Lundi.LabelText = _oBag.getTextEnumeration(Enumerations.e_Jours.Lundi, False)
        chk_Planif_Mardi.LabelText = _oBag.getTextEnumeration(Enumerations.e_Jours.Mardi, False)
        chk_Planif_Mercredi.LabelText = _oBag.getTextEnumeration(Enumerations.e_Jours.Mercredi, False)
        chk_Planif_Jeudi.LabelText = _oBag.getTextEnumeration(Enumerations.e_Jours.Jeudi, False)
        chk_Planif_Vendredi.LabelText = _oBag.getTextEnumeration(Enumerations.e_Jours.Vendredi, False)
        chk_Planif_Samedi.LabelText = _oBag.getTextEnumeration(Enumerations.e_Jours.Samedi, False)
        chk_Planif_Dimanche.LabelText = _oBag.getTextEnumeration(Enumerations.e_Jours.Dimanche, False)
        btn_Annuler.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0057", "Annuler")
        btn_Valider.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0058", "Valider")
        txt_Compte.LabelText = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0074", "Exécuter en tant que") 'Exécuter en tant que
        btn_Password.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0075", "Mot de passe") 'Mot de passe
        btn_ExecutionTache.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0136", "Exécution immédiate")

    End Sub

    ''' <summary>
    ''' Fills the software list with cboItem entries and binds the server list. The base list is
    ''' filled later, per server, by f_GetListeBases.
    ''' </summary>
    Private Sub Formulaire_Charger_Liste()

        Me.Cursor = Cursors.WaitCursor
        ' Enum.GetValues yields the values sorted by their underlying number. A value that
        ' GetVisibilite marks Interne is added only when the application setting Visibilite is
        ' also Interne; other values are added unconditionally. Because entries can be skipped, a
        ' combo index need not match the enum value, which is why f_Positionne_Source searches by
        ' Valeur.
        For Each itm As Enumerations.e_Logiciels In System.Enum.GetValues(GetType(Enumerations.e_Logiciels))
            If Enumerations.GetVisibilite(itm) = "Interne" Then
                If My.Settings.Visibilite = "Interne" Then
                    cbo_ListeLogiciel.Items.Add(New cboItem(_oBag.getTextEnumeration(itm, False), CInt(itm)))
                End If
            Else
                cbo_ListeLogiciel.Items.Add(New cboItem(_oBag.getTextEnumeration(itm, False), CInt(itm)))
            End If
        Next
        ' cboItem exposes Valeur and Affichage. Elsewhere the code reads the selected cboItem
        ' directly rather than SelectedValue.
        cbo_ListeLogiciel.ValueMember = "Valeur"
        cbo_ListeLogiciel.DisplayMember = "Affichage"

        ' Binding the data source can raise SelectedIndexChanged on the server combo, which
        ' reloads the base list through f_GetListeBases.
        cbo_ListeServeurs.DataSource = _oBag.InstancesSQL.Instances
        cbo_ListeServeurs.ValueMember = "Id"
        cbo_ListeServeurs.DisplayMember = "Serveur_Instance"
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns True when the form may be hidden. The save question is asked only when something was
    ''' edited, the mode is not Creation, and Valider or immediate execution is still enabled, so an
    ''' unsaved Creation entry is dropped without asking. Yes runs the full Configuration_Valider
    ''' and keeps the form open if it fails. No discards the control edits, though a password
    ''' accepted through btn_Password_Click is already stored in _ConfigurationCourante.
    ''' </summary>
    Private Function Formulaire_Annuler_Saisie() As Boolean

        If _blnModification And (_ModeSaisie <> Enumerations.e_ModeSaisie.Creation) Then
            If btn_ExecutionTache.Enabled Or btn_Valider.Enabled Then
                If MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0126", "La configuration a été modifiée, Désirez-vous sauvegarder ?"),
                       MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration")) = MsgBoxResult.Yes Then

                    If Not Configuration_Valider() Then
                        Formulaire_Annuler_Saisie = False
                    Else
                        Formulaire_Annuler_Saisie = True
                    End If
                Else
                    Formulaire_Annuler_Saisie = True
                End If
            Else
                Formulaire_Annuler_Saisie = True
            End If
        Else
            Formulaire_Annuler_Saisie = True
        End If

    End Function

    ''' <summary>
    ''' Escape follows the same route as the Annuler button, including the save question.
    ''' </summary>
    Private Sub Formulaire_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            If Formulaire_Annuler_Saisie() Then
                Me.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' An identifier of 0 empties the base list. Any other identifier loads the databases of that
    ''' instance for the selected software, so a software item must already be selected. Rebinding
    ''' raises the base combo's SelectedIndexChanged, which refreshes the file name preview.
    ''' </summary>
    Private Sub f_GetListeBases(ByVal p_Identifiant As Integer)
        Dim _ListeBases As claCollectionBasesSQLSERVER
        Me.Cursor = Cursors.WaitCursor
        If p_Identifiant <> 0 Then
            _ListeBases = New claCollectionBasesSQLSERVER(
                _oBag.InstancesSQL.getInstance(p_Identifiant),
                CType(DirectCast(cbo_ListeLogiciel.SelectedItem, cboItem).Valeur, Enumerations.e_Logiciels))
            cbo_ListeBases.DataSource = _ListeBases.ListeBases
            cbo_ListeBases.DisplayMember = "Nom_Base"
            cbo_ListeBases.ValueMember = "Id"
        Else
            cbo_ListeBases.DataSource = Nothing
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Selects software, server and base by value rather than by index. The order is required.
    ''' Setting the server raises its SelectedIndexChanged, which has no _blnInitialise guard and
    ''' reloads the bases for that server using the software just selected. Only after that reload
    ''' can the stored base name be found.
    ''' </summary>
    Private Sub f_Positionne_Source()
        Dim _Cpt As Int16

        _Cpt = 0
        ' Index 1 is the fallback when no entry carries the stored software value, for example
        ' when that value was filtered out as internal. It needs at least two entries in the list.
        cbo_ListeLogiciel.SelectedIndex = 1
        For Each itm As cboItem In cbo_ListeLogiciel.Items
            If itm.Valeur = _ConfigurationCourante.Logiciel Then
                cbo_ListeLogiciel.SelectedIndex = _Cpt
                Exit For
            End If
            _Cpt += 1
        Next

        _Cpt = 0
        ' Cleared first, so a stored server name that is absent from the list leaves no server
        ' selected, and Controler_Configuration will then demand one.
        cbo_ListeServeurs.SelectedIndex = -1
        For Each itm As claInstanceSQLSERVER In cbo_ListeServeurs.Items
            If itm.Serveur_Instance = _ConfigurationCourante.Serveur Then
                cbo_ListeServeurs.SelectedIndex = _Cpt
                Exit For
            End If
            _Cpt += 1
        Next

        _Cpt = 0
        cbo_ListeBases.SelectedIndex = -1
        ' Searches the list just loaded for the matched server. With no match, the base stays
        ' unselected.
        For Each itm As claBaseSQLSERVER In cbo_ListeBases.Items
            If itm.Nom_Base = _ConfigurationCourante.Base Then
                cbo_ListeBases.SelectedIndex = _Cpt
                Exit For
            End If
            _Cpt += 1
        Next

        ' Set last. Its TextChanged is ignored because _blnInitialise is still True.
        txt_Description.Text = _ConfigurationCourante.Description

    End Sub

    Private Sub f_Positionne_Planification()

        ' Jours_Planification holds one bit per day, and each box is checked when its bit is
        ' present. A value holding the Lundi and Vendredi bits checks only those two days.
        chk_Planif_Active.Checked = _ConfigurationCourante.Planification_Active
        chk_Planif_Lundi.Checked = (_ConfigurationCourante.Jours_Planification And Calrevo.PlanificateurTache.Declencheur.Jours.Lundi) <> 0
        chk_Planif_Mardi.Checked = (_ConfigurationCourante.Jours_Planification And Calrevo.PlanificateurTache.Declencheur.Jours.Mardi) <> 0
        chk_Planif_Mercredi.Checked = (_ConfigurationCourante.Jours_Planification And Calrevo.PlanificateurTache.Declencheur.Jours.Mercredi) <> 0
        chk_Planif_Jeudi.Checked = (_ConfigurationCourante.Jours_Planification And Calrevo.PlanificateurTache.Declencheur.Jours.Jeudi) <> 0
        chk_Planif_Vendredi.Checked = (_ConfigurationCourante.Jours_Planification And Calrevo.PlanificateurTache.Declencheur.Jours.Vendredi) <> 0
        chk_Planif_Samedi.Checked = (_ConfigurationCourante.Jours_Planification And Calrevo.PlanificateurTache.Declencheur.Jours.Samedi) <> 0
        chk_Planif_Dimanche.Checked = (_ConfigurationCourante.Jours_Planification And Calrevo.PlanificateurTache.Declencheur.Jours.Dimanche) <> 0
        ' Only hour and minute survive. A stored time of 07:05:42 is formatted as 07:05, and
        ' DateTime.Parse of a time alone gives today's date at 07:05:00.
        txt_Heure.BoxDate = DateTime.Parse(Format(_ConfigurationCourante.Heure_Planification.Hour, "00") & ":" & Format(_ConfigurationCourante.Heure_Planification.Minute, "00"))
        txt_Compte.BoxText = _ConfigurationCourante.Compte
        ' A configuration that runs only for the logged-on user needs no password, so the button
        ' is enabled only when ExecutionSiLoguer is False.
        If _ConfigurationCourante.ExecutionSiLoguer Then
            btn_Password.Enabled = False
        Else
            btn_Password.Enabled = True
        End If

    End Sub

    Private Sub f_Positionne_Destination()
        txt_Repertoire_Destination.Text = _ConfigurationCourante.Repertoire_Destination
        txt_Nb_Sauvegarde.Text = _ConfigurationCourante.Nombre_Sauvegarde_Concervee
        ' getNomFichierSauvegarde derives the preview from the identifier, the selected software
        ' and the base.
        txt_Nom_Fichier_Sauvegarde.Text = getNomFichierSauvegarde()
    End Sub

    Private Sub f_Lecture_Source()
        ' Reverse of f_Positionne_Source. The casts assume that a software, a server and a base
        ' are selected, which Controler_Configuration checks before Configuration_Sauver is
        ' reached.
        _ConfigurationCourante.Logiciel = CType(DirectCast(cbo_ListeLogiciel.SelectedItem, cboItem).Valeur, Enumerations.e_Logiciels)
        _ConfigurationCourante.Serveur = DirectCast(cbo_ListeServeurs.SelectedItem, claInstanceSQLSERVER).Serveur_Instance
        _ConfigurationCourante.Base = DirectCast(cbo_ListeBases.SelectedItem, claBaseSQLSERVER).Nom_Base
        _ConfigurationCourante.Description = txt_Description.Text
    End Sub

    Private Sub f_Lecture_Planification()
        _ConfigurationCourante.Planification_Active = chk_Planif_Active.Checked
        ' Days are rebuilt from zero, and each checked box ORs in its bit. Checking Lundi and
        ' Mercredi stores exactly Lundi Or Mercredi, and unchecked days are not kept from the
        ' previous value.
        _ConfigurationCourante.Jours_Planification = CType(0, Calrevo.PlanificateurTache.Declencheur.Jours)
        If chk_Planif_Lundi.Checked Then
            _ConfigurationCourante.Jours_Planification =
                _ConfigurationCourante.Jours_Planification Or Calrevo.PlanificateurTache.Declencheur.Jours.Lundi
        End If
        If chk_Planif_Mardi.Checked Then
            _ConfigurationCourante.Jours_Planification =
                _ConfigurationCourante.Jours_Planification Or Calrevo.PlanificateurTache.Declencheur.Jours.Mardi
        End If
        If chk_Planif_Mercredi.Checked Then
            _ConfigurationCourante.Jours_Planification =
                _ConfigurationCourante.Jours_Planification Or Calrevo.PlanificateurTache.Declencheur.Jours.Mercredi
        End If
        If chk_Planif_Jeudi.Checked Then
            _ConfigurationCourante.Jours_Planification =
                _ConfigurationCourante.Jours_Planification Or Calrevo.PlanificateurTache.Declencheur.Jours.Jeudi
        End If
        If chk_Planif_Vendredi.Checked Then
            _ConfigurationCourante.Jours_Planification =
                _ConfigurationCourante.Jours_Planification Or Calrevo.PlanificateurTache.Declencheur.Jours.Vendredi
        End If
        If chk_Planif_Samedi.Checked Then
            _ConfigurationCourante.Jours_Planification =
                _ConfigurationCourante.Jours_Planification Or Calrevo.PlanificateurTache.Declencheur.Jours.Samedi
        End If
        If chk_Planif_Dimanche.Checked Then
            _ConfigurationCourante.Jours_Planification =
                    _ConfigurationCourante.Jours_Planification Or Calrevo.PlanificateurTache.Declencheur.Jours.Dimanche
        End If
        ' Stored as the control's full DateTime, date part included; f_Positionne_Planification
        ' keeps only its hour and minute when reloading.
        _ConfigurationCourante.Heure_Planification = txt_Heure.BoxDate
        _ConfigurationCourante.Compte = txt_Compte.BoxText
    End Sub

    Private Sub f_Lecture_Destination()
        _ConfigurationCourante.Repertoire_Destination = txt_Repertoire_Destination.Text
        ' CShort rounds a decimal text to the nearest integer. It raises InvalidCastException for
        ' empty or non-numeric text and OverflowException outside -32768 to 32767. On either
        ' exception, Repertoire_Destination has already been assigned.
        _ConfigurationCourante.Nombre_Sauvegarde_Concervee = CShort(txt_Nb_Sauvegarde.Text)
    End Sub

    ''' <summary>
    ''' Shows whether the scheduler knows a task for this configuration's identifier, and sets which
    ''' buttons are usable. Immediate execution is allowed only for a task that is found in a state
    ''' other than 267010. Validation is blocked only when the scheduler cannot be reached.
    ''' </summary>
    Private Sub f_Positionne_StatutTache()
        Dim t As Calrevo.PlanificateurTache.Tache

        Try
            t = _oBag.Planification.getTache(_ConfigurationCourante.Identifiant)
            ' Both buttons are reset before the checks, so the result of a previous load does not
            ' carry over.
            btn_Valider.Enabled = True
            btn_ExecutionTache.Enabled = False
            ' A missing task leaves execution disabled and Valider enabled.
            If t Is Nothing Then
                lblStatut.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0028", "Tâche non trouvée")
                lblStatut.BackColor = Color.Red
            Else
                ' There are three outcomes by state code: 267010 gives the orange label and leaves
                ' execution disabled; 267011 gives the light green label; any other code gives the
                ' green label. Both of the latter enable execution.
                If t.Etat = 267010 Then
                    lblStatut.BackColor = Color.Orange
                    lblStatut.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0029", "Tâche trouvée, désactivée")
                ElseIf t.Etat = 267011 Then
                    lblStatut.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0030", "Tâche trouvée, jamais exécutée")
                    lblStatut.BackColor = Color.LightGreen
                    btn_ExecutionTache.Enabled = True
                Else
                    lblStatut.BackColor = Color.Green
                    lblStatut.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0031", "Tâche trouvée et active")
                    btn_ExecutionTache.Enabled = True
                End If
            End If
        Catch ex As Exception
            ' With the scheduler unreachable, Valider is disabled too, so the form can only be
            ' cancelled. Formulaire_Annuler_Saisie then asks no question, because both buttons are
            ' off.
            lblStatut.Text = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0139", "Impossible d'accéder au gestionnaire de planification.")
            lblStatut.BackColor = Color.Red
            btn_ExecutionTache.Enabled = False
            btn_Valider.Enabled = False
        End Try

    End Sub

    ''' <summary>
    ''' Tests the account typed in txt_Compte with a real Windows logon, returns the outcome and
    ''' shows a message on rejection. A non-empty p_MotPasse, or p_blnForce, tests the given
    ''' password, which lets btn_Password_Click try an empty one. Otherwise the password stored in
    ''' the configuration is tested. Any exception yields False without a message.
    ''' </summary>
    Private Function f_ControleNomUtilisateur(Optional ByVal p_MotPasse As String = "", Optional ByVal p_blnForce As Boolean = False) As Boolean

        Dim tokenHandle As New IntPtr(0)
        Dim returnValue As Boolean
        Dim strDomaine As String
        Dim strLogin As String
        Dim strMotPasse As String
        Dim StrTmp() As String

        Try
            ' DOMAINE\login splits into domain and login. Text without a backslash uses the
            ' current user's domain, and for a\b\c only a and b are used.
            StrTmp = Split(txt_Compte.Text, "\")
            If StrTmp.Length > 1 Then
                strDomaine = StrTmp(0)
                strLogin = StrTmp(1)
            Else
                strDomaine = Environment.UserDomainName
                strLogin = StrTmp(0)
                txt_Compte.Text = strDomaine & "\" & strLogin
            End If

            If p_MotPasse <> "" Or p_blnForce Then
                strMotPasse = p_MotPasse
            Else
                strMotPasse = _ConfigurationCourante.MotPasse
            End If
            ' A configuration without a stored password gives Nothing here, and it is turned into
            ' an empty string before the call.
            If strMotPasse Is Nothing Then strMotPasse = String.Empty
            ' LogonUser returns False when Windows rejects the account or password, and only that
            ' result is used.
            returnValue = LogonUser(strLogin, strDomaine, strMotPasse, 2, 0, tokenHandle)
            If returnValue = False Then
                MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0129", "Le compte utilisateur et/ou le mot de passe fourni n'est pas correct."), MsgBoxStyle.Critical, "Vérification du compte utilisateur WINDOWS")
            End If
            f_ControleNomUtilisateur = returnValue

        Catch ex As Exception
            f_ControleNomUtilisateur = False
        End Try
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure after showing its message;
    ''' the caller keeps the form open on False. The logon test comes last, so its message box
    ''' appears only once all the fields have passed.
    ''' </summary>
    Private Function Controler_Configuration() As Boolean

        ' A software must be selected, and a value equal to e_Logiciels.Aucun is refused.
        If DirectCast(cbo_ListeLogiciel.SelectedItem, cboItem).Valeur = Enumerations.e_Logiciels.Aucun Then
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0101", "Le logiciel doit être renseigné."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
            Return (False)
        End If

        If cbo_ListeServeurs.SelectedItem Is Nothing Then
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0102", "Le serveur doit être renseigné."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
            Return (False)
        End If

        ' An instance whose Serveur_Instance is blank or only spaces counts as no server.
        If DirectCast(cbo_ListeServeurs.SelectedItem, claInstanceSQLSERVER).Serveur_Instance.Trim.Length = 0 Then
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0102", "Le serveur doit être renseigné."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
            Return (False)
        End If

        If cbo_ListeBases.SelectedItem Is Nothing Then
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0103", "La base doit être renseignée."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
            Return (False)
        End If

        If DirectCast(cbo_ListeBases.SelectedItem, claBaseSQLSERVER).Nom_Base.Trim.Length = 0 Then
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0103", "La base doit être renseignée."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
            Return (False)
        End If

        ' At least one of the seven day boxes must be checked, whatever the state of Planification
        ' Active.
        If Not (chk_Planif_Lundi.Checked Or chk_Planif_Mardi.Checked Or chk_Planif_Mercredi.Checked Or chk_Planif_Jeudi.Checked Or chk_Planif_Vendredi.Checked Or chk_Planif_Samedi.Checked Or chk_Planif_Dimanche.Checked) Then
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0128", "Vous devez obligatoirement sélectionner au moins un jour."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
            Return (False)
        End If

        ' An account is required only when the global parameter does not restrict execution to the
        ' logged-on user. The logon check below runs in both cases.
        If _oBag.Parametres.Execute_Tache_Si_Loguer = False Then
            If txt_Compte.BoxText.Trim.Length = 0 Then
                MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0104", "Un compte utilisateur WINDOWS doit être renseigné."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
                Return (False)
            End If
        End If

        ' Blank or spaces-only text fails before the existence test below.
        If txt_Repertoire_Destination.BoxText.Trim.Length = 0 Then
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0105", "Le répertoire de sauvegarde n'est pas renseigné."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
            Return (False)
        End If

        ' Checked from this machine, so the folder must be reachable from where the form runs.
        If Not System.IO.Directory.Exists(txt_Repertoire_Destination.BoxText) Then
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0106", "Le répertoire de sauvegarde n'existe pas."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
            Return (False)
        End If

        ' A destination that claTools.EstLecteurReseau does not report as a network drive is
        ' accepted only when the server's machine name equals this computer's name, compared
        ' without case. For example, server SRV01 with D:\Backup is rejected on machine PC42 but
        ' accepted on SRV01. And evaluates both operands; the server cast holds because a server
        ' was checked above.
        If Not claTools.EstLecteurReseau(txt_Repertoire_Destination.BoxText) And
            DirectCast(cbo_ListeServeurs.SelectedItem, claInstanceSQLSERVER).NomServeur.ToUpper <> Environment.MachineName.ToUpper Then
                MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0130", "Un serveur distant ne peut être sauvegardé sur un disque local."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0127", "Contrôle de la configuration"))
            Return (False)
        End If

        ' Tests the stored password, not typed text. A new password reaches the configuration only
        ' through btn_Password_Click.
        If Not (f_ControleNomUtilisateur("", False)) Then
            Return (False)
        End If

        Return (True)

    End Function

    ''' <summary>
    ''' Builds the backup file name shown to the user; XX is literal text. An identifier of -1
    ''' stands for a configuration not yet stored: it is numbered with the current configuration
    ''' count and uses the base selected in the combo. Otherwise the stored identifier and the
    ''' stored Base are used, so picking another base in an existing configuration leaves the
    ''' preview unchanged until the next load.
    ''' </summary>
    Private Function getNomFichierSauvegarde() As String
        Dim _Base As String

        If _ConfigurationCourante.Identifiant = -1 Then
            If Not (cbo_ListeBases.SelectedItem Is Nothing) Then
                _Base = DirectCast(cbo_ListeBases.SelectedItem, claBaseSQLSERVER).Nom_Base
            Else
                _Base = String.Empty
            End If
            ' With four configurations, ReflexClient and base CLI selected, this gives
            ' Config.04.(Doc_)CLI.job.XX.bak. Another software with base PAIE gives
            ' Config.04.PAIE.job.XX.bak, and with no base selected the base part is empty.
            getNomFichierSauvegarde = "Config." & Format(_oBag.Configurations.Count, "00") & "." & IIf(DirectCast(cbo_ListeLogiciel.SelectedItem, cboItem).Valeur = Enumerations.e_Logiciels.ReflexClient, "(Doc_)", "") & _Base & ".job.XX.bak"
        Else
            ' With identifier 3 and stored base PAIE for a software other than ReflexClient, this
            ' gives Config.03.PAIE.job.XX.bak.
            getNomFichierSauvegarde = "Config." & Format(_ConfigurationCourante.Identifiant, "00") & "." & IIf(DirectCast(cbo_ListeLogiciel.SelectedItem, cboItem).Valeur = Enumerations.e_Logiciels.ReflexClient, "(Doc_)", "") & _ConfigurationCourante.Base & ".job.XX.bak"
        End If
    End Function

    ''' <summary>
    ''' Runs the configuration's scheduled task at once and waits for it on the UI thread. The
    ''' launch is journalled first, even when no task is found. The task is started only in states
    ''' 267008, 267011 or 267012. The first loop waits while the state stays in that set, and the
    ''' second waits while it is 267009. Both loops fetch the task again on each pass, and DoEvents
    ''' keeps the window responsive. The exit code is then journalled and shown.
    ''' </summary>
    Private Sub f_ExecuteTachePlanifier()

        Dim tache As Calrevo.PlanificateurTache.Tache

        tache = _oBag.Planification.getTache(_ConfigurationCourante.Identifiant)
        _oBag.Journal.Ajoute_Evenement(
            e_TypeJournal.Evolution,
            _ConfigurationCourante.Identifiant,
            _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0097", "Lancement de la sauvegarde vers : %1", _ConfigurationCourante.Repertoire_Destination),
            _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0089", "Configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")), "0000", e_NiveauLog.Evenement)

        If Not tache Is Nothing Then
            Me.Cursor = Cursors.WaitCursor
            If tache.Etat = 267008 Or tache.Etat = 267011 Or tache.Etat = 267012 Then
                tache.Run()
                Do While tache.Etat = 267008 Or tache.Etat = 267011 Or tache.Etat = 267012
                    System.Windows.Forms.Application.DoEvents()
                    tache = _oBag.Planification.getTache(_ConfigurationCourante.Identifiant)
                Loop

                Do While tache.Etat = 267009
                    System.Windows.Forms.Application.DoEvents()
                    tache = _oBag.Planification.getTache(_ConfigurationCourante.Identifiant)
                Loop
            End If
            Me.Cursor = Cursors.Default
        End If
        ' A task removed since the form opened has nothing to report beyond the launch.
        If tache Is Nothing Then Exit Sub

        ' A non-zero exit code is journalled as an error and reported to the user. Format places
        ' its decimal digits into the placeholders around a literal x, so exit code 1 is written
        ' 0x01. A task that was not started because of its state is still judged by the exit code
        ' it reports.
        If tache.Code_Sortie <> 0 Then
            _oBag.Journal.Ajoute_Evenement(
                e_TypeJournal.Evolution,
                _ConfigurationCourante.Identifiant,
                _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0100", "Erreur lors de la sauvegarde : %1", Format(tache.Code_Sortie, "0x00")),
                _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0089", "Configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")), "0000", e_NiveauLog.Erreur)
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0131", "Une erreur est survenue lors de l'exécution de la sauvegarde, Veuillez lire le journal de la configuration."), MsgBoxStyle.Critical, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0137", "Exécution de sauvegarde"))
        Else
            _oBag.Journal.Ajoute_Evenement(
                            e_TypeJournal.Evolution,
                            _ConfigurationCourante.Identifiant,
                            _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0098", "Sauvegarde de la base terminée avec succès"),
                            _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0089", "Configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")), "0000", e_NiveauLog.Succes)
            MsgBox(_oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0000", "Sauvegarde de la base terminée avec succès."), MsgBoxStyle.Information, _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0137", "Exécution de sauvegarde"))
        End If
        tache = Nothing
    End Sub

    ''' <summary>
    ''' Copies _ConfigurationCourante into the controls and clears the dirty flag. _blnInitialise is
    ''' raised around the four steps, so their control changes are not taken as edits. The status
    ''' step comes last, so the button states it sets are the final ones. Nothing happens when no
    ''' configuration is set.
    ''' </summary>
    Private Sub Configuration_Charger()
        If _ConfigurationCourante IsNot Nothing Then
            ' Loading starts clean, so reusing the hidden instance for another configuration does
            ' not carry the previous dirty flag over.
            _blnModification = False
            _blnInitialise = True
            f_Positionne_Source()
            f_Positionne_Planification()
            f_Positionne_Destination()
            f_Positionne_StatutTache()
            _blnInitialise = False
            _CompteValide = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the controls back into the configuration and persists it, but only when an account is
    ''' filled in; with an empty account nothing is stored, journalled or scheduled. New and
    ''' duplicated configurations are journalled as creations, added to _oBag.Configurations and
    ''' given a new scheduled task. Others are journalled as modifications, and their task is
    ''' updated with the account and password.
    ''' </summary>
    Private Sub Configuration_Sauver()
        If _ConfigurationCourante IsNot Nothing Then

            ' Destination is read first, then planning, then source, each straight from the
            ' controls.
            f_Lecture_Destination()
            f_Lecture_Planification()
            f_Lecture_Source()
            ' Compte was just read from txt_Compte by f_Lecture_Planification.
            If _ConfigurationCourante.Compte <> "" Then
                ' Enregistrement runs before the journal entry, so the identifier journalled for a
                ' new configuration is the one it holds after saving.
                _ConfigurationCourante.Enregistrement()
                If _ModeSaisie = Enumerations.e_ModeSaisie.Creation Or _ModeSaisie = Enumerations.e_ModeSaisie.Duplication Then
                    _oBag.Journal.Ajoute_Evenement(
                        e_TypeJournal.Evolution,
                        _ConfigurationCourante.Identifiant,
                        _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0121", "Création de la configuration"),
                        _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0089", "Configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")), "0000", e_NiveauLog.Evenement)
                Else
                    _oBag.Journal.Ajoute_Evenement(
                        e_TypeJournal.Evolution,
                        _ConfigurationCourante.Identifiant,
                        _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0122", "Modification de la configuration"),
                        _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0089", "Configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")), "0000", e_NiveauLog.Evenement)
                End If

                ' On raffraichit le planificateur
                If _ModeSaisie = Enumerations.e_ModeSaisie.Creation Or _ModeSaisie = Enumerations.e_ModeSaisie.Duplication Then
                    _oBag.Configurations.Add(_ConfigurationCourante)
                    ' The task receives the account and the password held by the configuration,
                    ' which btn_Password_Click may have just set.
                    _oBag.Planification.AjouterTache(_ConfigurationCourante, _ConfigurationCourante.Compte, _ConfigurationCourante.MotPasse)
                Else
                    _oBag.Planification.ModifierTache(_ConfigurationCourante, _ConfigurationCourante.Compte, _ConfigurationCourante.MotPasse)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the configuration. A warning is journalled, the configuration's own journal entries
    ''' are erased, the scheduled task is removed, and the configuration's Suppression is called.
    ''' Each outcome leaves its own entry: code 1002 when task removal fails, code 1001 when
    ''' Suppression returns True, and a second warning otherwise.
    ''' </summary>
    Private Sub Configuration_Supprimer()

        If _ConfigurationCourante IsNot Nothing Then
            _oBag.Journal.Ajoute_Evenement(
                e_TypeJournal.Application,
                _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0123", "Suppression de la configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")),
                _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0089", "Configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")), "0000", e_NiveauLog.Avertissement)

            ' The history is erased before the task is removed, so it is gone even when that
            ' removal then fails.
            _oBag.Journal.Efface_Evenements(e_TypeJournal.Evolution, _ConfigurationCourante.Identifiant)
            If _oBag.Planification.SupprimerTache(_ConfigurationCourante) Then
                ' On raffraichit le planificateur
                If _ConfigurationCourante.Suppression Then
                    _oBag.Journal.Ajoute_Evenement(
                        e_TypeJournal.Application,
                        _ConfigurationCourante.Identifiant,
                        _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0086", "Une erreur est survenue lors de la suppression de la configuration, Veuillez contacter le support technique"),
                        _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0089", "Configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")), "1001", e_NiveauLog.Erreur)
                Else
                    _oBag.Journal.Ajoute_Evenement(
                        e_TypeJournal.Application,
                        _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0123", "Suppression de la configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")),
                        _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0089", "Configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")), "0000", e_NiveauLog.Avertissement)
                End If
            Else
                _oBag.Journal.Ajoute_Evenement(
                    e_TypeJournal.Application,
                    _ConfigurationCourante.Identifiant,
                    _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0086", "Une erreur est survenue lors de la suppression de la configuration, Veuillez contacter le support technique"),
                    _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0089", "Configuration : %1", Format(_ConfigurationCourante.Identifiant, "00")), "1002", e_NiveauLog.Erreur)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Every mode must pass Controler_Configuration, including its logon check. Consultation then
    ''' returns True without saving, and Suppression deletes the configuration. The cursor is put back to what it was on entry.
    ''' </summary>
    Private Function Configuration_Valider() As Boolean
        Dim _Cursor As Cursor = Me.Cursor
        Configuration_Valider = False
        Me.Cursor = Cursors.WaitCursor
        If Not Controler_Configuration() Then
            Configuration_Valider = False
        Else
            ' Creation, Duplication and Modification share Configuration_Sauver, which uses
            ' _ModeSaisie itself to choose between adding and updating the scheduled task.
            Select Case _ModeSaisie
                Case Enumerations.e_ModeSaisie.Creation, Enumerations.e_ModeSaisie.Duplication
                    Configuration_Sauver()
                    Configuration_Valider = True
                Case Enumerations.e_ModeSaisie.Consultation
                    Configuration_Valider = True
                Case Enumerations.e_ModeSaisie.Modification
                    Configuration_Sauver()
                    Configuration_Valider = True
                Case Enumerations.e_ModeSaisie.Suppression
                    Configuration_Supprimer()
                    Configuration_Valider = True
            End Select
        End If
        Me.Cursor = _Cursor
    End Function

    ''' <summary>
    ''' No _blnInitialise guard, because the base list must also reload during
    ''' Configuration_Charger, where f_Positionne_Source relies on it before searching for the
    ''' stored base.
    ''' </summary>
    Private Sub cbo_ListeServeurs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbo_ListeServeurs.SelectedIndexChanged
        If Not cbo_ListeServeurs.SelectedItem Is Nothing Then
            f_GetListeBases(DirectCast(cbo_ListeServeurs.SelectedItem, claInstanceSQLSERVER).Id)
        End If
    End Sub

    Private Sub btn_Valider_Click(sender As Object, e As EventArgs) Handles btn_Valider.Click
        ' The form is hidden only on success. On failure, Controler_Configuration has already
        ' shown the reason and the fields stay editable.
        If Configuration_Valider() Then
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Closing by the user is cancelled and the form is only hidden, so the same instance can be
    ''' shown again. This path skips the save prompt of Formulaire_Annuler_Saisie. An application
    ''' exit or a Windows shutdown closes it.
    ''' </summary>
    Private Sub frm_DetailConfiguration_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Other reasons, such as the owner form or the task manager closing it, let the close
        ' proceed.
        If e.CloseReason <> CloseReason.UserClosing And e.CloseReason <> CloseReason.None Then Exit Sub
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub btn_Annuler_Click(sender As Object, e As EventArgs) Handles btn_Annuler.Click
        ' Same path as Escape: the form is hidden only when Formulaire_Annuler_Saisie allows it.
        If Formulaire_Annuler_Saisie() Then
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Keeps asking for a password until Windows accepts the account with it, or until the user
    ''' leaves the dialog without OK. The same dialog instance is shown again after each rejection
    ''' and is disposed once at the end.
    ''' </summary>
    Private Sub btn_Password_Click(sender As Object, e As EventArgs) Handles btn_Password.Click
        Dim frmPassword As frm_Password

        frmPassword = New frm_Password(_oBag)
        frmPassword.StartPosition = FormStartPosition.CenterParent
        Dim CompteValide As Boolean = False
        Do
            If frmPassword.ShowDialog() <> DialogResult.OK Then
                Exit Do
            End If
            ' Hidden before the logon test, so any rejection message appears with the dialog off
            ' screen.
            frmPassword.Hide()

            ' Forced mode tests exactly the typed password, even an empty one, instead of falling
            ' back to the stored one.
            CompteValide = f_ControleNomUtilisateur(frmPassword.Password, True)
        Loop Until CompteValide
        ' Only an accepted password is stored. The form is then marked modified, and immediate
        ' execution is disabled until the next load.
        If CompteValide Then
            _ConfigurationCourante.MotPasse = frmPassword.Password
            _blnModification = True
            btn_ExecutionTache.Enabled = False
        End If
        frmPassword.Dispose()
    End Sub

    ''' <summary>
    ''' Also fires when f_ControleNomUtilisateur adds the domain prefix, which then counts as an
    ''' edit.
    ''' </summary>
    Private Sub txt_Compte_TextChanged(sender As Object, e As EventArgs) Handles txt_Compte.TextChanged
        If _blnInitialise Then Exit Sub
        _CompteValide = False
        _blnModification = True
        btn_ExecutionTache.Enabled = False
    End Sub

    Private Sub cbo_ListeBases_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbo_ListeBases.SelectedIndexChanged
        ' Refreshed before the guard, so the preview also follows the base list being rebound
        ' during loading.
        txt_Nom_Fichier_Sauvegarde.Text = getNomFichierSauvegarde()
        If _blnInitialise Then Exit Sub
        _blnModification = True
        btn_ExecutionTache.Enabled = False
    End Sub

    ''' <summary>
    ''' Opens the folder browser on the current destination when that folder exists, and on c:\
    ''' otherwise. A folder on a network drive is stored in the UNC form returned by
    ''' claTools.GetUNCPath. An accepted choice marks the form modified.
    ''' </summary>
    Private Sub txt_Repertoire_Destination_RightButtonClick(sender As Object, e As EventArgs) Handles txt_Repertoire_Destination.RightButtonClick
        Dim folderDlg As System.Windows.Forms.FolderBrowserDialog

        folderDlg = New System.Windows.Forms.FolderBrowserDialog()
        folderDlg.RootFolder = Environment.SpecialFolder.Desktop
        If (txt_Repertoire_Destination.BoxText.Trim.Length <> 0) Then
            If System.IO.Directory.Exists(txt_Repertoire_Destination.BoxText) Then
                folderDlg.SelectedPath = txt_Repertoire_Destination.BoxText
            Else
                folderDlg.SelectedPath = "c:\"
            End If
        Else
            folderDlg.SelectedPath = "c:\"
        End If
        If (folderDlg.ShowDialog() = DialogResult.OK) Then
            If claTools.EstLecteurReseau(folderDlg.SelectedPath) Then
                txt_Repertoire_Destination.BoxText = claTools.GetUNCPath(folderDlg.SelectedPath)
            Else
                txt_Repertoire_Destination.BoxText = folderDlg.SelectedPath
            End If
            _blnModification = True
            btn_ExecutionTache.Enabled = False
        End If
    End Sub

    Private Sub txt_Repertoire_Destination_LeftButtonClick(sender As Object, e As EventArgs) Handles txt_Repertoire_Destination.LeftButtonClick
        ' Quotes are stripped from the path so it stays one quoted argument to explorer. Shell
        ' returns without waiting for the window.
        Shell("explorer """ & txt_Repertoire_Destination.BoxText.Replace("""", "") & """", AppWinStyle.NormalFocus, False)
    End Sub

    ''' <summary>
    ''' Ignored during loading. A selected software with a positive value unlocks server and base
    ''' and reloads the bases for the current server. Otherwise both lists are locked and cleared.
    ''' Every path past the guard marks the form modified.
    ''' </summary>
    Private Sub cbo_ListeLogiciel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbo_ListeLogiciel.SelectedIndexChanged

        If _blnInitialise Then Exit Sub
        If Not cbo_ListeLogiciel.SelectedItem Is Nothing Then
            If DirectCast(cbo_ListeLogiciel.SelectedItem, cboItem).Valeur > 0 Then
                cbo_ListeServeurs.Enabled = True
                cbo_ListeBases.Enabled = True
                If Not cbo_ListeServeurs.SelectedItem Is Nothing Then
                    f_GetListeBases(DirectCast(cbo_ListeServeurs.SelectedItem, claInstanceSQLSERVER).Id)
                    ' Reset after the reload because the base list depends on the software, so a
                    ' base from the previous list does not stay selected.
                    cbo_ListeBases.SelectedIndex = -1
                End If
            Else
                cbo_ListeServeurs.Enabled = False
                cbo_ListeBases.Enabled = False
                cbo_ListeServeurs.SelectedIndex = -1
                cbo_ListeBases.SelectedIndex = -1
            End If
        Else
            cbo_ListeServeurs.Enabled = False
            cbo_ListeBases.Enabled = False
            cbo_ListeServeurs.SelectedIndex = -1
            cbo_ListeBases.SelectedIndex = -1
        End If

        _blnModification = True
        btn_ExecutionTache.Enabled = False
    End Sub

    Private Sub btn_ExecutionTache_Click(sender As Object, e As EventArgs) Handles btn_ExecutionTache.Click
        ' Runs the task as currently scheduled; unsaved edits have already disabled this button.
        f_ExecuteTachePlanifier()
    End Sub

    ''' <summary>
    ''' One handler serves Planification Active and all seven day boxes.
    ''' </summary>
    Private Sub chk_Planif_Active_CheckedChanged(sender As Object, e As EventArgs) Handles chk_Planif_Active.CheckedChanged, chk_Planif_Dimanche.CheckedChanged, chk_Planif_Jeudi.CheckedChanged, chk_Planif_Lundi.CheckedChanged, chk_Planif_Mardi.CheckedChanged, chk_Planif_Mercredi.CheckedChanged, chk_Planif_Samedi.CheckedChanged, chk_Planif_Vendredi.CheckedChanged
        If _blnInitialise Then Exit Sub
        _blnModification = True
        btn_ExecutionTache.Enabled = False
    End Sub

    Private Sub txt_Description_TextChanged(sender As Object, e As EventArgs) Handles txt_Description.TextChanged
        If _blnInitialise Then Exit Sub
        _blnModification = True
        btn_ExecutionTache.Enabled = False
    End Sub

    ''' <summary>
    ''' Adds a server that is missing from the list. The typed name is uppercased, and a connection
    ''' is opened with the string from _oBag.GetConnectionString for the selected software. Only
    ''' when it opens is an instance created, added to _oBag.InstancesSQL, rebound and selected.
    ''' Cancelling the input box returns an empty string and does nothing. Any exception from
    ''' opening onward shows the connection error message.
    ''' </summary>
    Private Sub cbo_ListeServeurs_RightButtonClick(sender As Object, e As EventArgs) Handles cbo_ListeServeurs.RightButtonClick
        Dim strTitre As String
        Dim strMessage As String
        Dim strSaisie As String = String.Empty
        Dim cnxServeur As New SqlClient.SqlConnection
        Dim instance As New claInstanceSQLSERVER

        strMessage = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0164",
                                                "Saisissez le nom du serveur ainsi que le nom de l'instance sur laquelle vous désirez vous connecter.")
        strTitre = _oBag.Localisation.GetText(e_IdClasse.frm_DetailConfiguration, "_#0165",
                                              "Recherche d'un serveur inconnu dans la liste")
        strSaisie = InputBox(strMessage, strTitre, strSaisie)
        strSaisie = strSaisie.ToUpper
        If strSaisie.Trim.Length > 0 Then
            cnxServeur.ConnectionString = _oBag.GetConnectionString(CType(DirectCast(cbo_ListeLogiciel.SelectedItem, cboItem).Valeur, Enumerations.e_Logiciels), strSaisie)
            Try
                cnxServeur.Open()
                If cnxServeur.State = ConnectionState.Open Then
                    instance.EstCluster = False
                    ' The new Id is the count before the addition, for example 3 when three
                    ' instances are listed.
                    instance.Id = _oBag.InstancesSQL.Instances.Count
                    Dim StrTmp() As String
                    ' SRV01\INST gives server SRV01 and instance INST, and a bare SRV01 gives an
                    ' empty instance. Three or more parts set neither name.
                    StrTmp = strSaisie.Split("\"c)
                    If StrTmp.Length = 1 Then
                        instance.NomInstance = String.Empty
                        instance.NomServeur = StrTmp(0)
                    ElseIf StrTmp.Length = 2 Then
                        instance.NomInstance = StrTmp(1)
                        instance.NomServeur = StrTmp(0)
                    End If
                    instance.NumeroVersion = cnxServeur.ServerVersion
                    _oBag.InstancesSQL.AddInstance(instance)
                    cbo_ListeServeurs.DataSource = _oBag.InstancesSQL.Instances
                    Dim i
                    i = 0
                    ' The new entry is found by its Serveur_Instance text, and selecting it
                    ' reloads the base list through the server combo's handler.
                    cbo_ListeServeurs.SelectedIndex = -1
                    For Each oInstance As claInstanceSQLSERVER In cbo_ListeServeurs.Items
                        If oInstance.Serveur_Instance = instance.Serveur_Instance Then
                            cbo_ListeServeurs.SelectedIndex = i
                            Exit For
                        End If
                        i += 1
                    Next
                End If
            Catch ex As Exception
                MessageBox.Show(Me, "La connection au serveur a échouée", "Erreur de connection",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
        ' Reached whether or not the connection opened.
        cnxServeur.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a SQL Server login string to the master database for the selected software. Each
    ''' listed software has a fixed login name and a password read from appSettings under its own
    ''' key. Another value leaves both empty, and a missing key gives Nothing, which &amp; treats as
    ''' an empty string. For SRV01\INST with Prosper it starts
    ''' Server=SRV01\INST;Database=master;User ID=PROSPER, followed by the configured password.
    ''' </summary>
    Private Function f_GetConnectionString(ByVal p_Instance As String) As String
        Dim _User As String = String.Empty
        Dim _Password As String = String.Empty

        Select Case DirectCast(cbo_ListeLogiciel.SelectedItem, cboItem).Valeur
            Case Enumerations.e_Logiciels.Prosper
                _User = "PROSPER"
                _Password = System.Configuration.ConfigurationManager.AppSettings("PROSPER_DB_PASSWORD")
            Case Enumerations.e_Logiciels.ReflexClient
                _User = "reflexclient"
                _Password = System.Configuration.ConfigurationManager.AppSettings("REFLEXCLIENT_DB_PASSWORD")
            Case Enumerations.e_Logiciels.ReflexClient26
                _User = "user_reflexclient"
                _Password = System.Configuration.ConfigurationManager.AppSettings("REFLEXCLIENT26_DB_PASSWORD")
            Case Enumerations.e_Logiciels.DirectPlanning
                _User = "user_directplanning"
                _Password = System.Configuration.ConfigurationManager.AppSettings("DIRECTPLANNING_DB_PASSWORD")
            Case Enumerations.e_Logiciels.TFS
                _User = "tfs"
                _Password = System.Configuration.ConfigurationManager.AppSettings("TFS_DB_PASSWORD")
        End Select
        ' Construction de la chaine de connection
        Return "Server=" & p_Instance & ";Database=master;User ID=" & _User & ";Password=" & _Password & ";Trusted_Connection=False;"
    End Function

End Class
