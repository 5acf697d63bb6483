<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VSColorPad
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ts_Couleur = New System.Windows.Forms.ToolStrip()
        Me.SuspendLayout()
        '
        'ts_Couleur
        '
        Me.ts_Couleur.BackColor = System.Drawing.SystemColors.Window
        Me.ts_Couleur.Dock = System.Windows.Forms.DockStyle.None
        Me.ts_Couleur.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ts_Couleur.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ts_Couleur.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ts_Couleur.Location = New System.Drawing.Point(190, 2)
        Me.ts_Couleur.Name = "ts_Couleur"
        Me.ts_Couleur.Padding = New System.Windows.Forms.Padding(0)
        Me.ts_Couleur.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ts_Couleur.Size = New System.Drawing.Size(31, 19)
        Me.ts_Couleur.TabIndex = 13
        Me.ts_Couleur.Text = "ToolStrip1"
        '
        'VSColorPad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ts_Couleur)
        Me.Name = "VSColorPad"
        Me.Size = New System.Drawing.Size(233, 36)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents ts_Couleur As System.Windows.Forms.ToolStrip

End Class
