<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Password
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Password))
        Me.txt_MotdePasse = New CalreVo.Controls.VSTextBox()
        Me.txt_ConfirmePass = New CalreVo.Controls.VSTextBox()
        Me.btn_Valider = New System.Windows.Forms.Button()
        Me.btn_Annuler = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txt_MotdePasse
        '
        Me.txt_MotdePasse.BoxWidth = 150
        Me.txt_MotdePasse.LabelText = "Mot de passe"
        Me.txt_MotdePasse.Location = New System.Drawing.Point(12, 12)
        Me.txt_MotdePasse.Name = "txt_MotdePasse"
        Me.txt_MotdePasse.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txt_MotdePasse.Size = New System.Drawing.Size(300, 20)
        Me.txt_MotdePasse.TabIndex = 0
        '
        'txt_ConfirmePass
        '
        Me.txt_ConfirmePass.BoxWidth = 150
        Me.txt_ConfirmePass.LabelText = "Confirmer le mot de passe"
        Me.txt_ConfirmePass.Location = New System.Drawing.Point(12, 38)
        Me.txt_ConfirmePass.Name = "txt_ConfirmePass"
        Me.txt_ConfirmePass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txt_ConfirmePass.Size = New System.Drawing.Size(300, 20)
        Me.txt_ConfirmePass.TabIndex = 1
        '
        'btn_Valider
        '
        Me.btn_Valider.Location = New System.Drawing.Point(154, 68)
        Me.btn_Valider.Name = "btn_Valider"
        Me.btn_Valider.Size = New System.Drawing.Size(75, 23)
        Me.btn_Valider.TabIndex = 2
        Me.btn_Valider.Text = "Valider"
        Me.btn_Valider.UseVisualStyleBackColor = True
        '
        'btn_Annuler
        '
        Me.btn_Annuler.Location = New System.Drawing.Point(235, 68)
        Me.btn_Annuler.Name = "btn_Annuler"
        Me.btn_Annuler.Size = New System.Drawing.Size(75, 23)
        Me.btn_Annuler.TabIndex = 3
        Me.btn_Annuler.Text = "Annuler"
        Me.btn_Annuler.UseVisualStyleBackColor = True
        '
        'frm_Password
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(322, 103)
        Me.Controls.Add(Me.btn_Annuler)
        Me.Controls.Add(Me.btn_Valider)
        Me.Controls.Add(Me.txt_ConfirmePass)
        Me.Controls.Add(Me.txt_MotdePasse)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Password"
        Me.Text = "Définir le mot de passe"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents txt_MotdePasse As CalreVo.Controls.VSTextBox
    Friend WithEvents txt_ConfirmePass As CalreVo.Controls.VSTextBox
    Friend WithEvents btn_Valider As System.Windows.Forms.Button
    Friend WithEvents btn_Annuler As System.Windows.Forms.Button
End Class
