<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Main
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
        Me.components = New System.ComponentModel.Container()
        Me.tls_Actions = New System.Windows.Forms.ToolStrip()
        Me.btn_Nouveau = New System.Windows.Forms.ToolStripButton()
        Me.btn_Dupliquer = New System.Windows.Forms.ToolStripButton()
        Me.btn_Consulter = New System.Windows.Forms.ToolStripButton()
        Me.btn_Modifier = New System.Windows.Forms.ToolStripButton()
        Me.btn_Supprimer = New System.Windows.Forms.ToolStripButton()
        Me.sep_0 = New System.Windows.Forms.ToolStripSeparator()
        Me.btn_SauvegardeImmediate = New System.Windows.Forms.ToolStripButton()
        Me.sep_1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btn_Preferences = New System.Windows.Forms.ToolStripButton()
        Me.btn_EffacerJournal = New System.Windows.Forms.ToolStripButton()
        Me.sep_2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btn_Quitter = New System.Windows.Forms.ToolStripButton()
        Me.spl_Main = New System.Windows.Forms.SplitContainer()
        Me.grd_Configurations = New CalreVo.Controls.VSDataGrid()
        Me.grd_Journal = New CalreVo.Controls.VSDataGrid()
        Me.img_Niveaux = New System.Windows.Forms.ImageList(Me.components)
        Me.tls_Actions.SuspendLayout()
        Me.spl_Main.Panel1.SuspendLayout()
        Me.spl_Main.Panel2.SuspendLayout()
        Me.spl_Main.SuspendLayout()
        Me.SuspendLayout()
        '
        'tls_Actions
        '
        Me.tls_Actions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btn_Nouveau, Me.btn_Dupliquer, Me.btn_Consulter, Me.btn_Modifier, Me.btn_Supprimer, Me.sep_0, Me.btn_SauvegardeImmediate, Me.sep_1, Me.btn_Preferences, Me.btn_EffacerJournal, Me.sep_2, Me.btn_Quitter})
        Me.tls_Actions.Font = Me.Font
        Me.tls_Actions.Name = "tls_Actions"
        '
        'btn_Nouveau
        '
        Me.btn_Nouveau.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        Me.btn_Nouveau.Image = Global.MelsaRio.My.Resources.Resources.fiche_new16
        Me.btn_Nouveau.Name = "btn_Nouveau"
        '
        'btn_Dupliquer
        '
        Me.btn_Dupliquer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        Me.btn_Dupliquer.Image = Global.MelsaRio.My.Resources.Resources.copier16
        Me.btn_Dupliquer.Name = "btn_Dupliquer"
        '
        'btn_Consulter
        '
        Me.btn_Consulter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        Me.btn_Consulter.Image = Global.MelsaRio.My.Resources.Resources.base_tool16
        Me.btn_Consulter.Name = "btn_Consulter"
        '
        'btn_Modifier
        '
        Me.btn_Modifier.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        Me.btn_Modifier.Image = Global.MelsaRio.My.Resources.Resources.fiche_edit16
        Me.btn_Modifier.Name = "btn_Modifier"
        '
        'btn_Supprimer
        '
        Me.btn_Supprimer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        Me.btn_Supprimer.Image = Global.MelsaRio.My.Resources.Resources.fiche_supp16
        Me.btn_Supprimer.Name = "btn_Supprimer"
        '
        'btn_SauvegardeImmediate
        '
        Me.btn_SauvegardeImmediate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        Me.btn_SauvegardeImmediate.Image = Global.MelsaRio.My.Resources.Resources.synchro16
        Me.btn_SauvegardeImmediate.Name = "btn_SauvegardeImmediate"
        '
        'btn_Preferences
        '
        Me.btn_Preferences.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        Me.btn_Preferences.Image = Global.MelsaRio.My.Resources.Resources.preference16
        Me.btn_Preferences.Name = "btn_Preferences"
        '
        'btn_EffacerJournal
        '
        Me.btn_EffacerJournal.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        Me.btn_EffacerJournal.Image = Global.MelsaRio.My.Resources.Resources.gomme
        Me.btn_EffacerJournal.Name = "btn_EffacerJournal"
        '
        'btn_Quitter
        '
        Me.btn_Quitter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        Me.btn_Quitter.Image = Global.MelsaRio.My.Resources.Resources.quitter16
        Me.btn_Quitter.Name = "btn_Quitter"
        '
        'spl_Main
        '
        Me.spl_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spl_Main.Name = "spl_Main"
        Me.spl_Main.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.spl_Main.Panel1.Controls.Add(Me.grd_Configurations)
        Me.spl_Main.Panel2.Controls.Add(Me.grd_Journal)
        Me.spl_Main.SplitterDistance = 250
        '
        'grd_Configurations
        '
        Me.grd_Configurations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grd_Configurations.Name = "grd_Configurations"
        Me.grd_Configurations.ReadOnly = True
        '
        'grd_Journal
        '
        Me.grd_Journal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grd_Journal.Name = "grd_Journal"
        Me.grd_Journal.ReadOnly = True
        '
        'img_Niveaux
        '
        Me.img_Niveaux.Images.Add(Global.MelsaRio.My.Resources.Resources.eventlogInfo)
        Me.img_Niveaux.Images.Add(Global.MelsaRio.My.Resources.Resources.eventlogWarn)
        Me.img_Niveaux.Images.Add(Global.MelsaRio.My.Resources.Resources.eventlogError)
        '
        'frm_Main
        '
        Me.ClientSize = New System.Drawing.Size(992, 616)
        Me.Controls.Add(Me.spl_Main)
        Me.Controls.Add(Me.tls_Actions)
        Me.Name = "frm_Main"
        Me.tls_Actions.ResumeLayout(False)
        Me.tls_Actions.PerformLayout()
        Me.spl_Main.Panel1.ResumeLayout(False)
        Me.spl_Main.Panel2.ResumeLayout(False)
        Me.spl_Main.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tls_Actions As System.Windows.Forms.ToolStrip
    Friend WithEvents btn_Nouveau As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Dupliquer As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Consulter As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Modifier As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Supprimer As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep_0 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btn_SauvegardeImmediate As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep_1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btn_Preferences As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_EffacerJournal As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep_2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btn_Quitter As System.Windows.Forms.ToolStripButton
    Friend WithEvents spl_Main As System.Windows.Forms.SplitContainer
    Friend WithEvents grd_Configurations As CalreVo.Controls.VSDataGrid
    Friend WithEvents grd_Journal As CalreVo.Controls.VSDataGrid
    Friend WithEvents img_Niveaux As System.Windows.Forms.ImageList
End Class
