<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_VisuJournal
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_VisuJournal))
        Me.txt_Origine = New CalreVo.Controls.VSTextBox()
        Me.txt_Niveau = New CalreVo.Controls.VSTextBox()
        Me.txt_Code = New CalreVo.Controls.VSTextBox()
        Me.txt_Description = New CalreVo.Controls.VSRichTextBox()
        Me.txt_DateHeure = New CalreVo.Controls.VSDateTimeBox()
        Me.btn_OK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txt_Origine
        '
        Me.txt_Origine.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_Origine.BoxWidth = 200
        Me.txt_Origine.LabelText = "Source"
        Me.txt_Origine.Location = New System.Drawing.Point(12, 98)
        Me.txt_Origine.Multiline = True
        Me.txt_Origine.Name = "txt_Origine"
        Me.txt_Origine.Size = New System.Drawing.Size(394, 56)
        Me.txt_Origine.TabIndex = 3
        '
        'txt_Niveau
        '
        Me.txt_Niveau.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_Niveau.BoxWidth = 200
        Me.txt_Niveau.LabelText = "Niveau"
        Me.txt_Niveau.Location = New System.Drawing.Point(12, 46)
        Me.txt_Niveau.Name = "txt_Niveau"
        Me.txt_Niveau.Size = New System.Drawing.Size(394, 20)
        Me.txt_Niveau.TabIndex = 1
        '
        'txt_Code
        '
        Me.txt_Code.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_Code.BoxWidth = 200
        Me.txt_Code.LabelText = "Code"
        Me.txt_Code.Location = New System.Drawing.Point(12, 72)
        Me.txt_Code.Name = "txt_Code"
        Me.txt_Code.Size = New System.Drawing.Size(394, 20)
        Me.txt_Code.TabIndex = 2
        '
        'txt_Description
        '
        Me.txt_Description.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_Description.Location = New System.Drawing.Point(12, 160)
        Me.txt_Description.Name = "txt_Description"
        Me.txt_Description.Size = New System.Drawing.Size(394, 207)
        Me.txt_Description.TabIndex = 4
        Me.txt_Description.Text = ""
        '
        'txt_DateHeure
        '
        Me.txt_DateHeure.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_DateHeure.BoxDataType = CalreVo.Controls.eDateTimeBoxDataType.DateTime
        Me.txt_DateHeure.BoxWidth = 122
        Me.txt_DateHeure.LabelText = "Date et Heure"
        Me.txt_DateHeure.Location = New System.Drawing.Point(12, 20)
        Me.txt_DateHeure.Name = "txt_DateHeure"
        Me.txt_DateHeure.Size = New System.Drawing.Size(390, 20)
        Me.txt_DateHeure.TabIndex = 0
        '
        'btn_OK
        '
        Me.btn_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_OK.Location = New System.Drawing.Point(325, 375)
        Me.btn_OK.Name = "btn_OK"
        Me.btn_OK.Size = New System.Drawing.Size(75, 23)
        Me.btn_OK.TabIndex = 5
        Me.btn_OK.Text = "OK"
        Me.btn_OK.UseVisualStyleBackColor = True
        '
        'frm_VisuJournal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(412, 410)
        Me.Controls.Add(Me.btn_OK)
        Me.Controls.Add(Me.txt_DateHeure)
        Me.Controls.Add(Me.txt_Description)
        Me.Controls.Add(Me.txt_Code)
        Me.Controls.Add(Me.txt_Niveau)
        Me.Controls.Add(Me.txt_Origine)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_VisuJournal"
        Me.Text = "frlm_VisuJournal"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txt_Origine As CalreVo.Controls.VSTextBox
    Friend WithEvents txt_Niveau As CalreVo.Controls.VSTextBox
    Friend WithEvents txt_Code As CalreVo.Controls.VSTextBox
    Friend WithEvents txt_Description As CalreVo.Controls.VSRichTextBox
    Friend WithEvents txt_DateHeure As CalreVo.Controls.VSDateTimeBox
    Friend WithEvents btn_OK As System.Windows.Forms.Button

#End Region

End Class
