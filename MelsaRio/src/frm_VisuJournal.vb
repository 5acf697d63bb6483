' Displays one journal event in a read-only dialog. The constructor stores the shared bag, locks
' every field, then sets the caption and labels through the bag's localisation lookup. Callers
' then pass an event row to Formulaire_Configurer to fill the fields. The properties read and
' write the same fields as strings.
Option Strict On
Public Class frm_VisuJournal

    ''' <summary>
    ''' Provides the localisation service; it must be assigned before Formulaire_Localiser runs,
    ''' which is why the constructor sets it first.
    ''' </summary>
    Private _oBag As claBag

    Property Code() As String
        Get
            Return Me.txt_Code.BoxText
        End Get
        Set(ByVal Value As String)
            Me.txt_Code.BoxText = Value
        End Set
    End Property
    Property DateHeure() As String
        Get
            Return CStr(Me.txt_DateHeure.BoxDate)
        End Get
        Set(ByVal Value As String)
            ' CDate parses using the current culture, so a string that is not a valid date throws
            ' InvalidCastException.
            Me.txt_DateHeure.BoxDate = CDate(Value)
        End Set
    End Property
    Property Description() As String
        Get
            Return Me.txt_Description.Text
        End Get
        Set(ByVal Value As String)
            Me.txt_Description.Text = Value
        End Set
    End Property
    Property Origine() As String
        Get
            Return Me.txt_Origine.BoxText
        End Get
        Set(ByVal Value As String)
            Me.txt_Origine.BoxText = Value
        End Set
    End Property
    Property Niveau() As String
        Get
            Return Me.txt_Niveau.BoxText
        End Get
        Set(ByVal Value As String)
            Me.txt_Niveau.BoxText = Value
        End Set
    End Property
    Sub New(ByRef p_bag As claBag)

        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent()
        Me._oBag = p_bag

        ' Initialisation runs before localisation; the two steps touch different field properties,
        ' so swapping them would not change the result.
        Call Me.Formulaire_Initialiser()
        Call Me.Formulaire_Localiser()

    End Sub
    Public Sub Formulaire_Configurer(ByVal p_row As dsJournal.EvenementsRow)
        ' With a Nothing row the fields keep their current values, which are empty right after
        ' construction.
        If p_row IsNot Nothing Then
            Me.txt_Code.BoxText = CStr(p_row.Code)
            Me.txt_DateHeure.BoxDate = p_row.DateHeure
            Me.txt_Description.Text = p_row.Description
            Me.txt_Origine.BoxText = p_row.Origine
            Me.txt_Niveau.BoxText = CStr(p_row.Niveau)
        End If
    End Sub
    Private Sub Formulaire_Initialiser()
        Me.txt_Code.ReadOnly = True
        Me.txt_DateHeure.ReadOnly = True
        Me.txt_Description.ReadOnly = True
        Me.txt_Niveau.ReadOnly = True
        Me.txt_Origine.ReadOnly = True
    End Sub
    Private Sub Formulaire_Localiser()
        ' Each lookup passes a key and a French fallback text, which is presumably used when the
        ' key has no translation.
        Me.Text = Me._oBag.Localisation.GetText(e_sLoc.Tous, "_#0107", "Détail de l'évènement")
        Me.txt_Code.LabelText = Me._oBag.Localisation.GetText(e_sLoc.Tous, "_#0108", "Code erreur")
        Me.txt_DateHeure.LabelText = Me._oBag.Localisation.GetText(e_sLoc.Tous, "_#0109", "Date de l'évènement")
        Me.txt_Niveau.LabelText = Me._oBag.Localisation.GetText(e_sLoc.Tous, "_#0081", "Niveau")
        Me.txt_Origine.LabelText = Me._oBag.Localisation.GetText(e_sLoc.Tous, "_#0084", "Source")
        Me.btn_OK.Text = Me._oBag.Localisation.GetText(e_sLoc.Tous, "_#0110", "Fermer")
    End Sub

    Private Sub btn_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_OK.Click
        Me.Close()
    End Sub
End Class
