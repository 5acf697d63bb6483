Public Class frm_Password
    Private _oBag As claBag

    Public Sub New(ByRef p_bag As claBag)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        _oBag = p_bag

        ' Must follow InitializeComponent and the _oBag assignment, since it uses both.
        Formulaire_Localiser()
    End Sub

    ReadOnly Property Password As String
        Get
            ' Only meaningful after OK, when both boxes are known to hold the same text.
            Return txt_ConfirmePass.BoxText
        End Get
    End Property

    Private Sub frm_Password_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Select Case e.CloseReason
            ' Closing from the title bar or Alt+F4 reports Cancel to the caller. Mono also raises
            ' UserClosing when a dialog ends after Valider, so a result already set is kept.
            Case CloseReason.UserClosing

                If Me.DialogResult = Windows.Forms.DialogResult.None Then Me.DialogResult = Windows.Forms.DialogResult.Cancel

        End Select

    End Sub

    'Press {ESC} to close
    Private Sub frm_Password_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Escape reaches the form even while a text box has focus, because the designer sets
        ' KeyPreview.
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

            Me.Hide()
        End If

    End Sub


    Private Sub Formulaire_Localiser()

        txt_MotdePasse.LabelText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0051", "Mot de passe")
        txt_ConfirmePass.LabelText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0133", "Confirmer le mot de passe")

        btn_Annuler.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0057", "Annuler")
        btn_Valider.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0058", "Valider")

        Me.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0134", "Définir le mot de passe")

    End Sub

    Private Sub btn_Valider_Click(sender As Object, e As EventArgs) Handles btn_Valider.Click

        ' Two empty boxes count as matching, so an empty password is accepted.
        If txt_ConfirmePass.BoxText = txt_MotdePasse.BoxText Then
            Me.Hide()
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            MsgBox(_oBag.Localisation.GetText(e_sLoc.Tous, "_#0111", "Les mots de passe ne correspondent pas"), MsgBoxStyle.Exclamation)
        End If

    End Sub
    Private Sub btn_Annuler_Click(sender As Object, e As EventArgs) Handles btn_Annuler.Click
        'Annuler
        Me.Hide()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub
End Class
