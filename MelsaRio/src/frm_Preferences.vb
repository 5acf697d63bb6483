' Preferences dialog that copies the values of the shared settings container into its controls and
' lets the user edit mail, security and language options. Opening it runs Formulaire_Configurer,
' which fills the language list, loads the current settings and then localises every label. OK
' checks the mail fields only when mail sending is enabled. It then copies the control values back
' into the same settings object and persists them before closing, while Escape closes without
' saving. A separate button sends a test mail built from the fields as currently typed.
Option Infer On

Imports System.Windows.Forms
Imports CalreVo.Controls

Public Class frm_Preferences

    Private _oBag As claBag         'Conteneur général de l'application
    ''' <summary>
    ''' Language returned by the localisation's ReadLanguage when the list is built; it is handed to
    ''' the language combo's Fill.
    ''' </summary>
    Private _ancien_Language As String
    Private _oVSCtlManager As VSCtlManager = New VSCtlManager()

    ''' <summary>
    ''' Keeps the caller's settings container, through which every load, save and text lookup in
    ''' this form passes.
    ''' </summary>
    Public Sub New(ByRef p_oBag As claBag)

        '   On lance l'initialisation du composant
        Me.InitializeComponent()

        _oBag = p_oBag

    End Sub

#Region "Gestion fichier de configuration"

    ''' <summary>
    ''' Runs after Formulaire_Charger_Liste has filled the combo, so the saved language key is set
    ''' on a list that already holds the loaded cultures.
    ''' </summary>
    Private Sub Charger_Settings()

        'Email
        Me.txt_Email_SMTP.BoxText = _oBag.Parametres.Serveur_SMTP
        Me.txt_Port.BoxText = _oBag.Parametres.Port_Serveur_SMTP
        Me.txt_Email_Destinataire.BoxText = _oBag.Parametres.Liste_Destinataires
        Me.chk_Email_Erreur.Checked = _oBag.Parametres.Envoie_Mail_Sur_Erreur

        'Securite
        Me.chk_Secu_Tache_Loguee.Checked = _oBag.Parametres.Execute_Tache_Si_Loguer
        Me.chk_EnvoiMail.Checked = _oBag.Parametres.Envoie_Mail_Actif


        'Langue
        Me.cbo_Langue.SelectedKey = _oBag.Parametres.Langue


    End Sub

    ''' <summary>
    ''' Writes the control values back into the shared settings object, then persists it; a failed
    ''' save only shows a warning, and btn_OK_Click still closes the form.
    ''' </summary>
    Private Sub Sauvegarder_Settings()

        'email
        _oBag.Parametres.Serveur_SMTP = Me.txt_Email_SMTP.BoxText
        ' A port that is not a number, accepted only when mail sending is off, is saved as 0.
        Integer.TryParse(Me.txt_Port.BoxText, _oBag.Parametres.Port_Serveur_SMTP)

        _oBag.Parametres.Liste_Destinataires = Me.txt_Email_Destinataire.BoxText
        _oBag.Parametres.Envoie_Mail_Sur_Erreur = Me.chk_Email_Erreur.Checked
        _oBag.Parametres.Execute_Tache_Si_Loguer = Me.chk_Secu_Tache_Loguee.Checked
        _oBag.Parametres.Envoie_Mail_Actif = Me.chk_EnvoiMail.Checked

        _oBag.Parametres.Langue = Me.cbo_Langue.SelectedKey

        If Not _oBag.Parametres.Sauvegarder() Then
            MsgBox(_oBag.Localisation.GetText(e_sLoc.Tous, "_#0140", "Erreur lors de l'enregistrement des préférences utilisateur."),MsgBoxStyle.Exclamation)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Builds the mail from the unsaved text boxes rather than the stored settings, so a server can
    ''' be tried before the preferences are validated.
    ''' </summary>
    Private Sub f_TestEmail()

        Dim oMail = New claMailDataBackup(_oBag)

        Try

            oMail.AdresseExpediteur = "expediteur@rapports.example"
            oMail.DestinataireA = Me.txt_Email_Destinataire.BoxText
            oMail.ServeurSMTP = Me.txt_Email_SMTP.BoxText
            ' Integer.Parse throws on a non-numeric port, and the Catch below then shows the same
            ' message as a refused send.
            oMail.PortServeurSMTP = Integer.Parse(Me.txt_Port.BoxText)
            oMail.Titre_Sauvegarde = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0150", "Test envoi de mail")
            oMail.Objet = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0153", "Volume DataBackup : Test d'envoi de mail")

            oMail.ChargeMessage("TestMail", True)

            If Not oMail.EnvoieMail Then

                MsgBox(_oBag.Localisation.GetText(e_sLoc.Tous, "_#0151", "Erreur lors de l'envoi du mail de test."), MsgBoxStyle.Exclamation)

            Else

                MsgBox(_oBag.Localisation.GetText(e_sLoc.Tous, "_#0152", "Message envoyé avec succès."), MsgBoxStyle.Exclamation)

            End If

        Catch ex As Exception

            MsgBox(_oBag.Localisation.GetText(e_sLoc.Tous, "_#0151", "Erreur lors de l'envoi du mail de test."), MsgBoxStyle.Exclamation)

        End Try

    End Sub

#Region "Gestion Formulaire"

    ''' <summary>
    ''' The order matters: the list is filled first, the settings are copied in next, and the labels
    ''' are localised last.
    ''' </summary>
    Public Sub Formulaire_Configurer(Optional ByVal p_Mode As Enumerations.e_ModeSaisie = Enumerations.e_ModeSaisie.Creation)

        Me.Formulaire_Charger_Liste()
        'chargement des informations de configuration
        Me.Formulaire_Initialiser()
        'Initialisation des libellés du formulaire
        Me.Formulaire_Localiser()
    End Sub

    Public Sub Formulaire_Initialiser()

        Me.Charger_Settings()

    End Sub


    Public Sub Formulaire_Localiser()

        Me.chk_EnvoiMail.LabelText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0132", "Activer l'envoi de mail")

        Me.cbo_Langue.LabelText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0044", "Langue")
        Me.txt_Email_SMTP.LabelText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0045", "Serveur SMTP")
        Me.txt_Port.LabelText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0167", "Port")
        Me.txt_Email_Destinataire.LabelText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0046", "Liste des destinataires")
        Me.chk_Email_Erreur.LabelText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0047", "Envoi d'email uniquement pour les sauvegardes en erreur")
        Me.chk_Secu_Tache_Loguee.LabelText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0048", "Les tâches planifiées ne s'exécutent que si un utilisateur est logué")
        Me.btn_OK.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0058", "Valider")
        Me.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0066", "Préférences")
        Me.pag_General.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0141", "Général")
        Me.pag_PosteTravail.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0142", "Poste de travail")
        Me.btn_TestEmail.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0154", "Envoyer un email de test")

    End Sub

    Private Sub Formulaire_Charger_Liste()

        _ancien_Language = _oBag.Localisation.ReadLanguage()

        'Charge les cultures de l'application
        Me.cbo_Langue.Fill(_ancien_Language)

    End Sub

    ''' <summary>
    ''' Escape closes the form without calling Sauvegarder_Settings, so any edits are discarded.
    ''' </summary>
    Private Sub Formulaire_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()

        End If

    End Sub


#End Region

    ''' <summary>
    ''' Saves and closes only when validation passes; otherwise the form stays open and the message
    ''' names the mail checkbox by filling its %1 placeholder with that label.
    ''' </summary>
    Private Sub btn_OK_Click(sender As System.Object, e As System.EventArgs) Handles btn_OK.Click

        If f_Controle_Preferences() Then

            Me.Sauvegarder_Settings()
            Me.Close()

        Else

            MsgBox(_oBag.Localisation.GetText(e_sLoc.Tous, "_#0124", "Vous devez spécifier un serveur SMTP et une adresse destinataire valide si vous avez coché la case << %1 >>.", Me.chk_EnvoiMail.LabelText),MsgBoxStyle.Critical,_oBag.Localisation.GetText(e_sLoc.Tous, "_#0125", "Contrôle des préférences"))

        End If

    End Sub

    ''' <summary>
    ''' Returns False at the first rule that fails; with mail sending unchecked every field is
    ''' accepted, which is why Sauvegarder_Settings has to tolerate a non-numeric port.
    ''' </summary>
    Private Function f_Controle_Preferences() As Boolean

        Dim w_Regex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("^[a-z0-9_.-]+@[a-z0-9.-]{2,}\.[a-z]{2,}(\s*[;,]\s*[a-z0-9_.-]+@[a-z0-9.-]{2,}\.[a-z]{2,})*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        If Me.chk_EnvoiMail.Checked Then

            If Me.txt_Email_SMTP.BoxText.Trim().Length = 0 Then
                Return False
            End If

            If Me.txt_Email_Destinataire.BoxText.Trim().Length = 0 Then
                Return False
            End If

            ' Passing Nothing as the output only checks that the port text parses as an Integer;
            ' the parsed value is discarded.
            If Not Integer.TryParse(Me.txt_Port.BoxText, Nothing) Then
                Return False
            End If

            If Not w_Regex.IsMatch(Me.txt_Email_Destinataire.BoxText) Then
                Return False
            End If

        End If

        Return True

    End Function

    Private Sub btn_TestEmail_Click(sender As System.Object, e As System.EventArgs) Handles btn_TestEmail.Click

        Me.f_TestEmail()

    End Sub

End Class
