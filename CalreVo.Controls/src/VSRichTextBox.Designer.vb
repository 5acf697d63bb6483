Partial Class VSRichTextBox

  '-- Menu Contextuel -- '
  Friend WithEvents cms_Edit As System.Windows.Forms.ContextMenuStrip

  'REMARQUE : la procédure suivante est requise par le concepteur Windows Form
  'Elle peut être modifiée à l’aide du concepteur Windows Form.  
  'Ne la modifiez pas à l’aide de l’éditeur de code.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

    MyBase.Dispose(disposing)

  End Sub

  ' NOTE : la procédure suivante est requise par le Concepteur de composants
  ' Elle peut être modifiée à l'aide du Concepteur de composants.  
  ' Ne la modifiez pas à l'aide de l'éditeur de code.
  Private Sub InitializeComponent()
    Me.cms_Edit = New System.Windows.Forms.ContextMenuStrip
    Me.ContextMenuStrip = Me.cms_Edit
    Me.AllowDrop = True
  End Sub

End Class
