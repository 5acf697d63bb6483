<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_DetailConfiguration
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_DetailConfiguration))
        Me.cbo_ListeLogiciel = New CalreVo.Controls.VSComboBox()
        Me.cbo_ListeBases = New CalreVo.Controls.VSComboBox()
        Me.grp_Base_De_Donnees = New System.Windows.Forms.GroupBox()
        Me.txt_Description = New CalreVo.Controls.VSTextBox()
        Me.grp_Planification = New System.Windows.Forms.GroupBox()
        Me.btn_ExecutionTache = New System.Windows.Forms.Button()
        Me.btn_Password = New System.Windows.Forms.Button()
        Me.txt_Compte = New CalreVo.Controls.VSTextBox()
        Me.txt_Heure = New CalreVo.Controls.VSDateTimeBox()
        Me.chk_Planif_Dimanche = New CalreVo.Controls.VSCheckBox()
        Me.chk_Planif_Samedi = New CalreVo.Controls.VSCheckBox()
        Me.chk_Planif_Vendredi = New CalreVo.Controls.VSCheckBox()
        Me.chk_Planif_Jeudi = New CalreVo.Controls.VSCheckBox()
        Me.chk_Planif_Mercredi = New CalreVo.Controls.VSCheckBox()
        Me.chk_Planif_Mardi = New CalreVo.Controls.VSCheckBox()
        Me.chk_Planif_Lundi = New CalreVo.Controls.VSCheckBox()
        Me.lblStatut = New System.Windows.Forms.Label()
        Me.chk_Planif_Active = New CalreVo.Controls.VSCheckBox()
        Me.grp_Destination = New System.Windows.Forms.GroupBox()
        Me.txt_Nom_Fichier_Sauvegarde = New CalreVo.Controls.VSTextBox()
        Me.txt_Nb_Sauvegarde = New CalreVo.Controls.VSTextBox()
        Me.btn_Annuler = New System.Windows.Forms.Button()
        Me.btn_Valider = New System.Windows.Forms.Button()
        Me.txt_Repertoire_Destination = New CalreVo.Controls.VSTextBox()
        Me.cbo_ListeServeurs = New CalreVo.Controls.VSComboBox()
        Me.grp_Base_De_Donnees.SuspendLayout()
        Me.grp_Planification.SuspendLayout()
        Me.grp_Destination.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbo_ListeLogiciel
        '
        Me.cbo_ListeLogiciel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cbo_ListeLogiciel.BoxWidth = 373
        Me.cbo_ListeLogiciel.ImageList = Nothing
        Me.cbo_ListeLogiciel.Item0ForeColor = System.Drawing.Color.Blue
        Me.cbo_ListeLogiciel.LabelText = "Logiciel"
        Me.cbo_ListeLogiciel.Location = New System.Drawing.Point(6, 19)
        Me.cbo_ListeLogiciel.Name = "cbo_ListeLogiciel"
        Me.cbo_ListeLogiciel.Size = New System.Drawing.Size(563, 24)
        Me.cbo_ListeLogiciel.TabIndex = 0
        '
        'cbo_ListeBases
        '
        Me.cbo_ListeBases.BoxWidth = 373
        Me.cbo_ListeBases.Enabled = False
        Me.cbo_ListeBases.ImageList = Nothing
        Me.cbo_ListeBases.Item0ForeColor = System.Drawing.Color.Blue
        Me.cbo_ListeBases.LabelText = "Base"
        Me.cbo_ListeBases.Location = New System.Drawing.Point(6, 76)
        Me.cbo_ListeBases.Name = "cbo_ListeBases"
        Me.cbo_ListeBases.Size = New System.Drawing.Size(563, 21)
        Me.cbo_ListeBases.TabIndex = 2
        '
        'grp_Base_De_Donnees
        '
        Me.grp_Base_De_Donnees.Controls.Add(Me.txt_Description)
        Me.grp_Base_De_Donnees.Controls.Add(Me.cbo_ListeLogiciel)
        Me.grp_Base_De_Donnees.Controls.Add(Me.cbo_ListeBases)
        Me.grp_Base_De_Donnees.Controls.Add(Me.cbo_ListeServeurs)
        Me.grp_Base_De_Donnees.Location = New System.Drawing.Point(9, 12)
        Me.grp_Base_De_Donnees.Name = "grp_Base_De_Donnees"
        Me.grp_Base_De_Donnees.Size = New System.Drawing.Size(594, 135)
        Me.grp_Base_De_Donnees.TabIndex = 0
        Me.grp_Base_De_Donnees.TabStop = False
        Me.grp_Base_De_Donnees.Text = "Base de données"
        '
        'txt_Description
        '
        Me.txt_Description.BoxWidth = 373
        Me.txt_Description.LabelText = "Description"
        Me.txt_Description.Location = New System.Drawing.Point(6, 103)
        Me.txt_Description.Name = "txt_Description"
        Me.txt_Description.Size = New System.Drawing.Size(564, 20)
        Me.txt_Description.TabIndex = 3
        '
        'grp_Planification
        '
        Me.grp_Planification.Controls.Add(Me.btn_ExecutionTache)
        Me.grp_Planification.Controls.Add(Me.btn_Password)
        Me.grp_Planification.Controls.Add(Me.txt_Compte)
        Me.grp_Planification.Controls.Add(Me.txt_Heure)
        Me.grp_Planification.Controls.Add(Me.chk_Planif_Dimanche)
        Me.grp_Planification.Controls.Add(Me.chk_Planif_Samedi)
        Me.grp_Planification.Controls.Add(Me.chk_Planif_Vendredi)
        Me.grp_Planification.Controls.Add(Me.chk_Planif_Jeudi)
        Me.grp_Planification.Controls.Add(Me.chk_Planif_Mercredi)
        Me.grp_Planification.Controls.Add(Me.chk_Planif_Mardi)
        Me.grp_Planification.Controls.Add(Me.chk_Planif_Lundi)
        Me.grp_Planification.Controls.Add(Me.lblStatut)
        Me.grp_Planification.Controls.Add(Me.chk_Planif_Active)
        Me.grp_Planification.Location = New System.Drawing.Point(9, 160)
        Me.grp_Planification.Name = "grp_Planification"
        Me.grp_Planification.Size = New System.Drawing.Size(594, 181)
        Me.grp_Planification.TabIndex = 1
        Me.grp_Planification.TabStop = False
        Me.grp_Planification.Text = "Planification"
        '
        'btn_ExecutionTache
        '
        Me.btn_ExecutionTache.Location = New System.Drawing.Point(450, 114)
        Me.btn_ExecutionTache.Name = "btn_ExecutionTache"
        Me.btn_ExecutionTache.Size = New System.Drawing.Size(138, 23)
        Me.btn_ExecutionTache.TabIndex = 11
        Me.btn_ExecutionTache.Text = "Execution immédiate"
        Me.btn_ExecutionTache.UseVisualStyleBackColor = True
        '
        'btn_Password
        '
        Me.btn_Password.Location = New System.Drawing.Point(450, 152)
        Me.btn_Password.Name = "btn_Password"
        Me.btn_Password.Size = New System.Drawing.Size(138, 23)
        Me.btn_Password.TabIndex = 12
        Me.btn_Password.Text = "Mot de passe"
        Me.btn_Password.UseVisualStyleBackColor = True
        '
        'txt_Compte
        '
        Me.txt_Compte.BoxWidth = 205
        Me.txt_Compte.LabelText = "Exécuté en tant que"
        Me.txt_Compte.Location = New System.Drawing.Point(14, 155)
        Me.txt_Compte.Name = "txt_Compte"
        Me.txt_Compte.Size = New System.Drawing.Size(405, 20)
        Me.txt_Compte.TabIndex = 10
        '
        'txt_Heure
        '
        Me.txt_Heure.BoxDataType = CalreVo.Controls.eDateTimeBoxDataType.Heure
        Me.txt_Heure.LabelText = "Heure"
        Me.txt_Heure.Location = New System.Drawing.Point(14, 117)
        Me.txt_Heure.Name = "txt_Heure"
        Me.txt_Heure.Size = New System.Drawing.Size(111, 20)
        Me.txt_Heure.TabIndex = 9
        '
        'chk_Planif_Dimanche
        '
        Me.chk_Planif_Dimanche.ImageList = Nothing
        Me.chk_Planif_Dimanche.Location = New System.Drawing.Point(110, 84)
        Me.chk_Planif_Dimanche.Name = "chk_Planif_Dimanche"
        Me.chk_Planif_Dimanche.Size = New System.Drawing.Size(90, 20)
        Me.chk_Planif_Dimanche.TabIndex = 8
        '
        'chk_Planif_Samedi
        '
        Me.chk_Planif_Samedi.ImageList = Nothing
        Me.chk_Planif_Samedi.Location = New System.Drawing.Point(14, 84)
        Me.chk_Planif_Samedi.Name = "chk_Planif_Samedi"
        Me.chk_Planif_Samedi.Size = New System.Drawing.Size(90, 20)
        Me.chk_Planif_Samedi.TabIndex = 7
        '
        'chk_Planif_Vendredi
        '
        Me.chk_Planif_Vendredi.ImageList = Nothing
        Me.chk_Planif_Vendredi.Location = New System.Drawing.Point(398, 58)
        Me.chk_Planif_Vendredi.Name = "chk_Planif_Vendredi"
        Me.chk_Planif_Vendredi.Size = New System.Drawing.Size(90, 20)
        Me.chk_Planif_Vendredi.TabIndex = 6
        '
        'chk_Planif_Jeudi
        '
        Me.chk_Planif_Jeudi.ImageList = Nothing
        Me.chk_Planif_Jeudi.Location = New System.Drawing.Point(302, 58)
        Me.chk_Planif_Jeudi.Name = "chk_Planif_Jeudi"
        Me.chk_Planif_Jeudi.Size = New System.Drawing.Size(90, 20)
        Me.chk_Planif_Jeudi.TabIndex = 5
        '
        'chk_Planif_Mercredi
        '
        Me.chk_Planif_Mercredi.ImageList = Nothing
        Me.chk_Planif_Mercredi.Location = New System.Drawing.Point(206, 58)
        Me.chk_Planif_Mercredi.Name = "chk_Planif_Mercredi"
        Me.chk_Planif_Mercredi.Size = New System.Drawing.Size(90, 20)
        Me.chk_Planif_Mercredi.TabIndex = 4
        '
        'chk_Planif_Mardi
        '
        Me.chk_Planif_Mardi.ImageList = Nothing
        Me.chk_Planif_Mardi.Location = New System.Drawing.Point(110, 58)
        Me.chk_Planif_Mardi.Name = "chk_Planif_Mardi"
        Me.chk_Planif_Mardi.Size = New System.Drawing.Size(90, 20)
        Me.chk_Planif_Mardi.TabIndex = 3
        '
        'chk_Planif_Lundi
        '
        Me.chk_Planif_Lundi.ImageList = Nothing
        Me.chk_Planif_Lundi.Location = New System.Drawing.Point(14, 58)
        Me.chk_Planif_Lundi.Name = "chk_Planif_Lundi"
        Me.chk_Planif_Lundi.Size = New System.Drawing.Size(90, 20)
        Me.chk_Planif_Lundi.TabIndex = 2
        '
        'lblStatut
        '
        Me.lblStatut.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.lblStatut.Location = New System.Drawing.Point(266, 25)
        Me.lblStatut.Name = "lblStatut"
        Me.lblStatut.Size = New System.Drawing.Size(313, 19)
        Me.lblStatut.TabIndex = 1
        Me.lblStatut.Text = "Label1"
        Me.lblStatut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chk_Planif_Active
        '
        Me.chk_Planif_Active.ImageList = Nothing
        Me.chk_Planif_Active.LabelText = "Planification Active"
        Me.chk_Planif_Active.Location = New System.Drawing.Point(14, 25)
        Me.chk_Planif_Active.Name = "chk_Planif_Active"
        Me.chk_Planif_Active.Size = New System.Drawing.Size(243, 20)
        Me.chk_Planif_Active.TabIndex = 0
        '
        'grp_Destination
        '
        Me.grp_Destination.Controls.Add(Me.txt_Nom_Fichier_Sauvegarde)
        Me.grp_Destination.Controls.Add(Me.txt_Nb_Sauvegarde)
        Me.grp_Destination.Controls.Add(Me.txt_Repertoire_Destination)
        Me.grp_Destination.Location = New System.Drawing.Point(9, 366)
        Me.grp_Destination.Name = "grp_Destination"
        Me.grp_Destination.Size = New System.Drawing.Size(594, 105)
        Me.grp_Destination.TabIndex = 2
        Me.grp_Destination.TabStop = False
        Me.grp_Destination.Text = "Destination"
        '
        'txt_Nom_Fichier_Sauvegarde
        '
        Me.txt_Nom_Fichier_Sauvegarde.BoxWidth = 373
        Me.txt_Nom_Fichier_Sauvegarde.LabelText = "Le fichier de sauvegarde sera nommé"
        Me.txt_Nom_Fichier_Sauvegarde.Location = New System.Drawing.Point(10, 74)
        Me.txt_Nom_Fichier_Sauvegarde.Name = "txt_Nom_Fichier_Sauvegarde"
        Me.txt_Nom_Fichier_Sauvegarde.ReadOnly = True
        Me.txt_Nom_Fichier_Sauvegarde.Size = New System.Drawing.Size(578, 20)
        Me.txt_Nom_Fichier_Sauvegarde.TabIndex = 2
        '
        'txt_Nb_Sauvegarde
        '
        Me.txt_Nb_Sauvegarde.BoxDataType = CalreVo.Controls.eTextBoxDataType.Entier
        Me.txt_Nb_Sauvegarde.BoxWidth = 50
        Me.txt_Nb_Sauvegarde.LabelText = "Nombre de sauvegarde à conserver"
        Me.txt_Nb_Sauvegarde.Location = New System.Drawing.Point(10, 48)
        Me.txt_Nb_Sauvegarde.MaxLength = 2
        Me.txt_Nb_Sauvegarde.MinValue = 1
        Me.txt_Nb_Sauvegarde.Name = "txt_Nb_Sauvegarde"
        Me.txt_Nb_Sauvegarde.Size = New System.Drawing.Size(255, 20)
        Me.txt_Nb_Sauvegarde.TabIndex = 1
        Me.txt_Nb_Sauvegarde.ZeroValue = CalreVo.Controls.eTextBoxZero.NonAutorise
        '
        'btn_Annuler
        '
        Me.btn_Annuler.Location = New System.Drawing.Point(528, 477)
        Me.btn_Annuler.Name = "btn_Annuler"
        Me.btn_Annuler.Size = New System.Drawing.Size(75, 23)
        Me.btn_Annuler.TabIndex = 3
        Me.btn_Annuler.Text = "Annuler"
        Me.btn_Annuler.UseVisualStyleBackColor = True
        '
        'btn_Valider
        '
        Me.btn_Valider.Location = New System.Drawing.Point(447, 477)
        Me.btn_Valider.Name = "btn_Valider"
        Me.btn_Valider.Size = New System.Drawing.Size(75, 23)
        Me.btn_Valider.TabIndex = 4
        Me.btn_Valider.Text = "Valider"
        Me.btn_Valider.UseVisualStyleBackColor = True
        '
        'txt_Repertoire_Destination
        '
        Me.txt_Repertoire_Destination.BoxWidth = 354
        Me.txt_Repertoire_Destination.LabelText = "Répertoire de sauvegarde"
        Me.txt_Repertoire_Destination.LbtnImage = CType(resources.GetObject("txt_Repertoire_Destination.LbtnImage"), System.Drawing.Image)
        Me.txt_Repertoire_Destination.LbtnVisible = True
        Me.txt_Repertoire_Destination.Location = New System.Drawing.Point(10, 22)
        Me.txt_Repertoire_Destination.Name = "txt_Repertoire_Destination"
        Me.txt_Repertoire_Destination.RbtnImage = My.Resources.Resources.charger
        Me.txt_Repertoire_Destination.RbtnVisible = True
        Me.txt_Repertoire_Destination.Size = New System.Drawing.Size(578, 20)
        Me.txt_Repertoire_Destination.TabIndex = 0
        '
        'cbo_ListeServeurs
        '
        Me.cbo_ListeServeurs.BoxWidth = 373
        Me.cbo_ListeServeurs.Enabled = False
        Me.cbo_ListeServeurs.ImageList = Nothing
        Me.cbo_ListeServeurs.Item0ForeColor = System.Drawing.Color.Blue
        Me.cbo_ListeServeurs.LabelText = "Serveur/Instance"
        Me.cbo_ListeServeurs.Location = New System.Drawing.Point(6, 48)
        Me.cbo_ListeServeurs.Name = "cbo_ListeServeurs"
        Me.cbo_ListeServeurs.RbtnButtonVisible = True
        Me.cbo_ListeServeurs.RbtnImage = My.Resources.Resources.servers
        Me.cbo_ListeServeurs.Size = New System.Drawing.Size(582, 22)
        Me.cbo_ListeServeurs.TabIndex = 1
        '
        'frm_DetailConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(615, 512)
        Me.Controls.Add(Me.btn_Valider)
        Me.Controls.Add(Me.btn_Annuler)
        Me.Controls.Add(Me.grp_Destination)
        Me.Controls.Add(Me.grp_Planification)
        Me.Controls.Add(Me.grp_Base_De_Donnees)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_DetailConfiguration"
        Me.Text = "Détail d'une configuration"
        Me.grp_Base_De_Donnees.ResumeLayout(False)
        Me.grp_Planification.ResumeLayout(False)
        Me.grp_Destination.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cbo_ListeLogiciel As CalreVo.Controls.VSComboBox
    Friend WithEvents cbo_ListeServeurs As CalreVo.Controls.VSComboBox
    Friend WithEvents cbo_ListeBases As CalreVo.Controls.VSComboBox
    Friend WithEvents grp_Base_De_Donnees As System.Windows.Forms.GroupBox
    Friend WithEvents txt_Description As CalreVo.Controls.VSTextBox
    Friend WithEvents grp_Planification As System.Windows.Forms.GroupBox
    Friend WithEvents grp_Destination As System.Windows.Forms.GroupBox
    Friend WithEvents chk_Planif_Active As CalreVo.Controls.VSCheckBox
    Friend WithEvents lblStatut As System.Windows.Forms.Label
    Friend WithEvents chk_Planif_Mardi As CalreVo.Controls.VSCheckBox
    Friend WithEvents chk_Planif_Lundi As CalreVo.Controls.VSCheckBox
    Friend WithEvents chk_Planif_Samedi As CalreVo.Controls.VSCheckBox
    Friend WithEvents chk_Planif_Vendredi As CalreVo.Controls.VSCheckBox
    Friend WithEvents chk_Planif_Jeudi As CalreVo.Controls.VSCheckBox
    Friend WithEvents chk_Planif_Mercredi As CalreVo.Controls.VSCheckBox
    Friend WithEvents chk_Planif_Dimanche As CalreVo.Controls.VSCheckBox
    Friend WithEvents txt_Repertoire_Destination As CalreVo.Controls.VSTextBox
    Friend WithEvents txt_Nb_Sauvegarde As CalreVo.Controls.VSTextBox
    Friend WithEvents txt_Nom_Fichier_Sauvegarde As CalreVo.Controls.VSTextBox
    Friend WithEvents btn_Annuler As System.Windows.Forms.Button
    Friend WithEvents btn_Valider As System.Windows.Forms.Button
    Friend WithEvents txt_Heure As CalreVo.Controls.VSDateTimeBox
    Friend WithEvents btn_Password As System.Windows.Forms.Button
    Friend WithEvents txt_Compte As CalreVo.Controls.VSTextBox
    Friend WithEvents btn_ExecutionTache As Button
End Class
