<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Preferences
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Preferences))
        Me.tab_Preferences = New System.Windows.Forms.TabControl()
        Me.pag_General = New System.Windows.Forms.TabPage()
        Me.grp_Email = New System.Windows.Forms.GroupBox()
        Me.txt_Port = New CalreVo.Controls.VSTextBox()
        Me.btn_TestEmail = New System.Windows.Forms.Button()
        Me.chk_Secu_Tache_Loguee = New CalreVo.Controls.VSCheckBox()
        Me.chk_EnvoiMail = New CalreVo.Controls.VSCheckBox()
        Me.chk_Email_Erreur = New CalreVo.Controls.VSCheckBox()
        Me.txt_Email_Destinataire = New CalreVo.Controls.VSTextBox()
        Me.txt_Email_SMTP = New CalreVo.Controls.VSTextBox()
        Me.pag_PosteTravail = New System.Windows.Forms.TabPage()
        Me.cbo_Langue = New CalreVo.Controls.VSLanguageBox()
        Me.btn_OK = New System.Windows.Forms.Button()
        Me.tab_Preferences.SuspendLayout()
        Me.pag_General.SuspendLayout()
        Me.grp_Email.SuspendLayout()
        Me.pag_PosteTravail.SuspendLayout()
        Me.SuspendLayout()
        '
        'tab_Preferences
        '
        Me.tab_Preferences.Controls.Add(Me.pag_General)
        Me.tab_Preferences.Controls.Add(Me.pag_PosteTravail)
        Me.tab_Preferences.Location = New System.Drawing.Point(0, 2)
        Me.tab_Preferences.Name = "tab_Preferences"
        Me.tab_Preferences.SelectedIndex = 0
        Me.tab_Preferences.Size = New System.Drawing.Size(744, 179)
        Me.tab_Preferences.TabIndex = 0
        '
        'pag_General
        '
        Me.pag_General.Controls.Add(Me.grp_Email)
        Me.pag_General.Location = New System.Drawing.Point(4, 22)
        Me.pag_General.Name = "pag_General"
        Me.pag_General.Padding = New System.Windows.Forms.Padding(3)
        Me.pag_General.Size = New System.Drawing.Size(736, 153)
        Me.pag_General.TabIndex = 0
        Me.pag_General.Text = "Général"
        Me.pag_General.UseVisualStyleBackColor = True
        '
        'grp_Email
        '
        Me.grp_Email.Controls.Add(Me.txt_Port)
        Me.grp_Email.Controls.Add(Me.btn_TestEmail)
        Me.grp_Email.Controls.Add(Me.chk_Secu_Tache_Loguee)
        Me.grp_Email.Controls.Add(Me.chk_EnvoiMail)
        Me.grp_Email.Controls.Add(Me.chk_Email_Erreur)
        Me.grp_Email.Controls.Add(Me.txt_Email_Destinataire)
        Me.grp_Email.Controls.Add(Me.txt_Email_SMTP)
        Me.grp_Email.Location = New System.Drawing.Point(9, 9)
        Me.grp_Email.Name = "grp_Email"
        Me.grp_Email.Size = New System.Drawing.Size(717, 136)
        Me.grp_Email.TabIndex = 0
        Me.grp_Email.TabStop = False
        Me.grp_Email.Text = "Email d'envoi des rapports"
        '
        'txt_Port
        '
        Me.txt_Port.BoxDataType = CalreVo.Controls.eTextBoxDataType.iEntier
        Me.txt_Port.BoxWidth = 50
        Me.txt_Port.LabelText = "Port"
        Me.txt_Port.Location = New System.Drawing.Point(487, 54)
        Me.txt_Port.Name = "txt_Port"
        Me.txt_Port.Size = New System.Drawing.Size(88, 20)
        Me.txt_Port.TabIndex = 6
        '
        'btn_TestEmail
        '
        Me.btn_TestEmail.Location = New System.Drawing.Point(511, 77)
        Me.btn_TestEmail.Name = "btn_TestEmail"
        Me.btn_TestEmail.Size = New System.Drawing.Size(200, 23)
        Me.btn_TestEmail.TabIndex = 5
        Me.btn_TestEmail.Text = "Envoyer un eMail de test"
        Me.btn_TestEmail.UseVisualStyleBackColor = True
        '
        'chk_Secu_Tache_Loguee
        '
        Me.chk_Secu_Tache_Loguee.ImageList = Nothing
        Me.chk_Secu_Tache_Loguee.LabelText = "Par défaut les tâches planifiées ne s'exécutent que si un utilisateur est logué"
        Me.chk_Secu_Tache_Loguee.Location = New System.Drawing.Point(442, 106)
        Me.chk_Secu_Tache_Loguee.Name = "chk_Secu_Tache_Loguee"
        Me.chk_Secu_Tache_Loguee.Size = New System.Drawing.Size(188, 20)
        Me.chk_Secu_Tache_Loguee.TabIndex = 0
        Me.chk_Secu_Tache_Loguee.Visible = False
        '
        'chk_EnvoiMail
        '
        Me.chk_EnvoiMail.Checked = True
        Me.chk_EnvoiMail.ImageList = Nothing
        Me.chk_EnvoiMail.LabelText = "Activer l'envoi de mail"
        Me.chk_EnvoiMail.Location = New System.Drawing.Point(16, 19)
        Me.chk_EnvoiMail.Name = "chk_EnvoiMail"
        Me.chk_EnvoiMail.Size = New System.Drawing.Size(346, 20)
        Me.chk_EnvoiMail.TabIndex = 1
        '
        'chk_Email_Erreur
        '
        Me.chk_Email_Erreur.ImageList = Nothing
        Me.chk_Email_Erreur.LabelText = "Envoi d'email uniquement pour les sauvegardes en erreur"
        Me.chk_Email_Erreur.Location = New System.Drawing.Point(16, 110)
        Me.chk_Email_Erreur.Name = "chk_Email_Erreur"
        Me.chk_Email_Erreur.Size = New System.Drawing.Size(346, 20)
        Me.chk_Email_Erreur.TabIndex = 4
        '
        'txt_Email_Destinataire
        '
        Me.txt_Email_Destinataire.BoxWidth = 300
        Me.txt_Email_Destinataire.LabelText = "Liste des destinataires"
        Me.txt_Email_Destinataire.Location = New System.Drawing.Point(16, 80)
        Me.txt_Email_Destinataire.Name = "txt_Email_Destinataire"
        Me.txt_Email_Destinataire.Size = New System.Drawing.Size(465, 20)
        Me.txt_Email_Destinataire.TabIndex = 3
        '
        'txt_Email_SMTP
        '
        Me.txt_Email_SMTP.BoxWidth = 300
        Me.txt_Email_SMTP.LabelText = "Serveur SMTP"
        Me.txt_Email_SMTP.Location = New System.Drawing.Point(16, 54)
        Me.txt_Email_SMTP.Name = "txt_Email_SMTP"
        Me.txt_Email_SMTP.Size = New System.Drawing.Size(465, 20)
        Me.txt_Email_SMTP.TabIndex = 2
        '
        'pag_PosteTravail
        '
        Me.pag_PosteTravail.Controls.Add(Me.cbo_Langue)
        Me.pag_PosteTravail.Location = New System.Drawing.Point(4, 22)
        Me.pag_PosteTravail.Name = "pag_PosteTravail"
        Me.pag_PosteTravail.Padding = New System.Windows.Forms.Padding(3)
        Me.pag_PosteTravail.Size = New System.Drawing.Size(736, 153)
        Me.pag_PosteTravail.TabIndex = 1
        Me.pag_PosteTravail.Text = "Poste de travail"
        Me.pag_PosteTravail.UseVisualStyleBackColor = True
        '
        'cbo_Langue
        '
        Me.cbo_Langue.BoxWidth = 200
        Me.cbo_Langue.ImageList = Nothing
        Me.cbo_Langue.Item0ForeColor = System.Drawing.Color.Blue
        Me.cbo_Langue.Location = New System.Drawing.Point(27, 23)
        Me.cbo_Langue.Name = "cbo_Langue"
        Me.cbo_Langue.Size = New System.Drawing.Size(418, 25)
        Me.cbo_Langue.TabIndex = 1
        '
        'btn_OK
        '
        Me.btn_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_OK.Location = New System.Drawing.Point(657, 188)
        Me.btn_OK.Name = "btn_OK"
        Me.btn_OK.Size = New System.Drawing.Size(75, 23)
        Me.btn_OK.TabIndex = 1
        Me.btn_OK.Text = "Terminer"
        Me.btn_OK.UseVisualStyleBackColor = True
        '
        'frm_Preferences
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(744, 223)
        Me.Controls.Add(Me.btn_OK)
        Me.Controls.Add(Me.tab_Preferences)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Preferences"
        Me.Text = "Préférences"
        Me.tab_Preferences.ResumeLayout(False)
        Me.pag_General.ResumeLayout(False)
        Me.grp_Email.ResumeLayout(False)
        Me.pag_PosteTravail.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tab_Preferences As System.Windows.Forms.TabControl
    Friend WithEvents pag_General As System.Windows.Forms.TabPage
    Friend WithEvents pag_PosteTravail As System.Windows.Forms.TabPage
    Friend WithEvents grp_Email As System.Windows.Forms.GroupBox
    Friend WithEvents chk_Email_Erreur As CalreVo.Controls.VSCheckBox
    Friend WithEvents txt_Email_Destinataire As CalreVo.Controls.VSTextBox
    Friend WithEvents txt_Email_SMTP As CalreVo.Controls.VSTextBox
    Friend WithEvents chk_Secu_Tache_Loguee As CalreVo.Controls.VSCheckBox
    Friend WithEvents cbo_Langue As CalreVo.Controls.VSLanguageBox
    Friend WithEvents btn_OK As System.Windows.Forms.Button
    Friend WithEvents chk_EnvoiMail As CalreVo.Controls.VSCheckBox
    Friend WithEvents btn_TestEmail As System.Windows.Forms.Button
    Friend WithEvents txt_Port As CalreVo.Controls.VSTextBox
End Class
