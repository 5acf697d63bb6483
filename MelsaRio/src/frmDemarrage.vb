Public NotInheritable Class frmDemarrage

#Region "Constructeur"
    Public Sub New()
        ' Cet appel est requis par le concepteur Windows Forms.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

    Private Sub frmDemarrage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The designer text is the format pattern, so version 3.5.7 shows "Version 3.05.07"; once
        ' formatted, the placeholders are gone.
        Version.Text = System.String.Format(Version.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)

        ' Affectez à la zone de texte Copyright la chaîne Copyright dont la valeur
        ' est attribuée dans la boîte de dialogue À propos de de Propriétés de l'application.  Vous pouvez modifier le
        ' texte Copyright du formulaire en modifiant la valeur dans la boîte de dialogue À propos de.
        Copyright.Text = My.Application.Info.Copyright

    End Sub
End Class
