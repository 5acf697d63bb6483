<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDemarrage
    Inherits System.Windows.Forms.Form

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        DetailsLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Copyright = New System.Windows.Forms.Label()
        Version = New System.Windows.Forms.Label()
        ApplicationTitle = New System.Windows.Forms.Label()
        DetailsLayoutPanel.SuspendLayout()
        SuspendLayout()
        '
        'DetailsLayoutPanel
        '
        DetailsLayoutPanel.BackColor = System.Drawing.Color.Transparent
        DetailsLayoutPanel.ColumnCount = 1
        DetailsLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 256.0!))
        DetailsLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 142.0!))
        DetailsLayoutPanel.Controls.Add(Copyright, 0, 1)
        DetailsLayoutPanel.Controls.Add(Version, 0, 0)
        DetailsLayoutPanel.Location = New System.Drawing.Point(246, 180)
        DetailsLayoutPanel.MaximumSize = New System.Drawing.Size(256, 56)
        DetailsLayoutPanel.Name = "DetailsLayoutPanel"
        DetailsLayoutPanel.RowCount = 2
        DetailsLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        DetailsLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        DetailsLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        DetailsLayoutPanel.Size = New System.Drawing.Size(256, 56)
        DetailsLayoutPanel.TabIndex = 2
        '
        'Copyright
        '
        Copyright.AutoEllipsis = True
        Copyright.AutoSize = True
        Copyright.BackColor = System.Drawing.Color.Transparent
        Copyright.Dock = System.Windows.Forms.DockStyle.Left
        Copyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Copyright.Location = New System.Drawing.Point(3, 28)
        Copyright.Name = "Copyright"
        Copyright.Size = New System.Drawing.Size(185, 28)
        Copyright.TabIndex = 2
        Copyright.Text = "Copyright Northwind Labs 2010"
        Copyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Version
        '
        Version.AutoEllipsis = True
        Version.AutoSize = True
        Version.BackColor = System.Drawing.Color.Transparent
        Version.Dock = System.Windows.Forms.DockStyle.Left
        Version.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Version.Location = New System.Drawing.Point(3, 0)
        Version.Name = "Version"
        Version.Size = New System.Drawing.Size(136, 28)
        Version.TabIndex = 1
        Version.Text = "Version {0}.{1:00}.{2:00}"
        Version.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ApplicationTitle
        '
        ApplicationTitle.BackColor = System.Drawing.Color.Transparent
        ApplicationTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ApplicationTitle.Location = New System.Drawing.Point(247, 123)
        ApplicationTitle.MaximumSize = New System.Drawing.Size(250, 93)
        ApplicationTitle.Name = "ApplicationTitle"
        ApplicationTitle.Size = New System.Drawing.Size(250, 34)
        ApplicationTitle.TabIndex = 4
        ApplicationTitle.Text = "Northwind DataBackup"
        ApplicationTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmDemarrage
        '
        AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        BackgroundImage = My.Resources.Resources.MelsaRio_start
        ClientSize = New System.Drawing.Size(514, 258)
        ControlBox = False
        Controls.Add(ApplicationTitle)
        Controls.Add(DetailsLayoutPanel)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmDemarrage"
        ShowInTaskbar = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        DetailsLayoutPanel.ResumeLayout(False)
        DetailsLayoutPanel.PerformLayout()
        ResumeLayout(False)

    End Sub
    Friend WithEvents DetailsLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Copyright As System.Windows.Forms.Label
    Friend WithEvents Version As System.Windows.Forms.Label
    Friend WithEvents ApplicationTitle As System.Windows.Forms.Label

End Class
