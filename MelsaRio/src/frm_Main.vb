Imports CalreVo.Controls

''' <summary>
''' Main window: the configurations above, the journal below, and a tool bar for the actions.
''' </summary>
Public Class frm_Main

    ''' <summary>
    ''' Application object supplied by the caller; every label, the configuration list, the journal
    ''' and the backup action go through it, and f_Rafraichir replaces its Configurations
    ''' collection.
    ''' </summary>
    Private _oBag As claBag
    ''' <summary>
    ''' These two columns are declared WithEvents, unlike the other columns, so that the CellFormat
    ''' handlers at the end of the form can attach to them. Both are created in
    ''' Formulaire_Configurer, so no formatting handler runs before that call.
    ''' </summary>
    Private WithEvents col_Logiciel As VSDataGridTextBoxColumn
    Private WithEvents col_Niveau As VSDataGridTextBoxColumn
    ''' <summary>
    ''' View of the journal's Evenements table, newest first, rebuilt on every refresh. grd_Journal
    ''' row indexes are positions in this view, which is why the journal handlers index the view and
    ''' not the table.
    ''' </summary>
    Private _dvJournal As DataView

    ''' <summary>
    ''' Only stores the bag and sets the title. The caller must then call Formulaire_Configurer,
    ''' because until then the grids have no styles, captions or data.
    ''' </summary>
    Public Sub New(ByRef p_oBag As claBag)

        '   On lance l'initialisation du composant
        Me.InitializeComponent()

        _oBag = p_oBag
        Me.Text = My.Application.Info.ProductName

    End Sub

    ''' <summary>
    ''' Builds one table style per grid, then binds the data. Each style's MappingName must equal
    ''' the list name the grid derives from its data source: the configuration type name for the
    ''' collection and the table name for the journal view. Otherwise the grid falls back to its
    ''' default columns.
    ''' </summary>
    Public Sub Formulaire_Configurer()
        Formulaire_Localiser()

        Dim oStyle As New DataGridTableStyle With {.MappingName = GetType(claConfiguration).Name}
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(0) With {.MappingName = "Identifiant", .HeaderText = "N°", .Width = 40, .ColumnType = eTextBoxColumnType.Integer})
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(1) With {.MappingName = "Description", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0037", "Description"), .Width = 200})
        ' Stored in a field so col_Logiciel_CellFormat can show the enumeration's display text in
        ' place of the stored Logiciel value.
        col_Logiciel = New VSDataGridTextBoxColumn(2) With {.MappingName = "Logiciel", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0039", "Logiciel"), .Width = 100}
        oStyle.GridColumnStyles.Add(col_Logiciel)
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(3) With {.MappingName = "Serveur", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0040", "Serveur/Instance"), .Width = 140})
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(4) With {.MappingName = "Base", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0038", "Base"), .Width = 110})
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(5) With {.MappingName = "Repertoire_Destination", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0052", "Répertoire de sauvegarde"), .Width = 180})
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(6) With {.MappingName = "Heure_Planification", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0055", "Heure"), .Width = 50, .Format = "HH:mm", .ColumnType = eTextBoxColumnType.Date})
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(7) With {.MappingName = "Planification_Active", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0056", "Planification Active"), .Width = 60, .ColumnType = eTextBoxColumnType.Boolean})
        grd_Configurations.TableStyles.Add(oStyle)

        oStyle = New DataGridTableStyle With {.MappingName = "Evenements"}
        ' Empty header and a 20-wide column because this column shows only an icon from
        ' img_Niveaux, picked per row by col_Niveau_CellFormat.
        col_Niveau = New VSDataGridTextBoxColumn(0) With {.MappingName = "Niveau", .HeaderText = "", .Width = 20, .ImageList = img_Niveaux}
        oStyle.GridColumnStyles.Add(col_Niveau)
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(1) With {.MappingName = "DateHeure", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0109", "Date de l'évènement"), .Width = 130, .Format = "g", .ColumnType = eTextBoxColumnType.Date})
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(2) With {.MappingName = "Origine", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0084", "Source"), .Width = 150})
        oStyle.GridColumnStyles.Add(New VSDataGridTextBoxColumn(3) With {.MappingName = "Premiere_ligne", .HeaderText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0037", "Description"), .Width = 500})
        grd_Journal.TableStyles.Add(oStyle)

        f_Rafraichir()
    End Sub

    Private Sub Formulaire_Localiser()
        btn_Nouveau.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0059", "Nouvelle")
        btn_Dupliquer.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0060", "Dupliquer")
        btn_Consulter.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0034", "Consultation")
        btn_Modifier.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0035", "Modification")
        btn_Supprimer.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0036", "Suppression")
        btn_SauvegardeImmediate.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0061", "Sauvegarde ponctuelle")
        btn_Preferences.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0066", "Préférences")
        btn_EffacerJournal.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0062", "Effacer le journal")
        btn_Quitter.Text = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0063", "Quitter")
        grd_Configurations.CaptionText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0064", "Configurations")
        grd_Journal.CaptionText = _oBag.Localisation.GetText(e_sLoc.Tous, "_#0065", "Journal")
    End Sub

    ''' <summary>
    ''' Reads the configurations again from their files and shows them with the journal.
    ''' </summary>
    Private Sub f_Rafraichir()
        ' Mono's DataGrid keeps the numbers of its selected rows when it gets a new, shorter DataSource,
        ' and throws at the next click: refreshing the old one first clears its selection.
        For Each grd As DataGrid In {grd_Configurations, grd_Journal}
            If grd.DataSource IsNot Nothing Then CType(grd.BindingContext(grd.DataSource), CurrencyManager).Refresh()
        Next
        ' Replaces the bag's collection rather than only the grid's source, so later readers of
        ' _oBag.Configurations get the reloaded list.
        _oBag.Configurations = New claCollectionConfiguration
        ' The grid's data source must stay a claCollectionConfiguration, because f_IdSelectionne
        ' and col_Logiciel_CellFormat cast it back to that type.
        grd_Configurations.DataSource = _oBag.Configurations.Filtre_Active(False)
        ' An empty row filter keeps all events, the sort puts the newest event at row 0, and
        ' CurrentRows leaves out deleted rows.
        _dvJournal = New DataView(_oBag.Journal.Journal.Tables("Evenements"), "", "DateHeure DESC", DataViewRowState.CurrentRows)
        grd_Journal.DataSource = _dvJournal
    End Sub

    ''' <summary>
    ''' Identifier of the configuration selected in the list, or 0 when there is none.
    ''' </summary>
    Private Function f_IdSelectionne() As Integer
        Dim colConfigs As claCollectionConfiguration = CType(grd_Configurations.DataSource, claCollectionConfiguration)
        ' Callers read 0 as no selection. The count test comes before Item, so an empty list is
        ' never indexed even if the grid still reports a current row.
        If colConfigs Is Nothing OrElse colConfigs.Count = 0 OrElse grd_Configurations.CurrentRowIndex < 0 Then Return 0
        Return CType(colConfigs.Item(grd_Configurations.CurrentRowIndex), claConfiguration).Identifiant
    End Function

    ''' <summary>
    ''' Shared by the five detail buttons. Every mode except Creation needs a selected configuration
    ''' and does nothing without one. Creation runs even with nothing selected, and then it passes
    ''' the 0 from f_IdSelectionne.
    ''' </summary>
    Private Sub f_Detail(ByVal p_Mode As Enumerations.e_ModeSaisie)
        Dim intId As Integer = f_IdSelectionne()
        If p_Mode <> Enumerations.e_ModeSaisie.Creation AndAlso intId = 0 Then Exit Sub
        Using frm As New frm_DetailConfiguration(_oBag)
            ' Suppression works on the configuration that an earlier call loaded.
            If p_Mode = Enumerations.e_ModeSaisie.Suppression Then frm.Formulaire_Configurer(Enumerations.e_ModeSaisie.Consultation, intId)
            frm.Formulaire_Configurer(p_Mode, intId)
            frm.StartPosition = FormStartPosition.CenterParent
            frm.ShowDialog(Me)
        End Using
        ' The detail window cancels its closing and hides itself; Mono re-enables the owner only
        ' when a dialog's FormClosed runs, so the main window is enabled again here.
        Me.Enabled = True
        ' The list and journal are reloaded whatever the dialog's outcome; its DialogResult is not
        ' read.
        f_Rafraichir()
    End Sub

    Private Sub btn_Nouveau_Click(sender As Object, e As EventArgs) Handles btn_Nouveau.Click
        f_Detail(Enumerations.e_ModeSaisie.Creation)
    End Sub

    Private Sub btn_Dupliquer_Click(sender As Object, e As EventArgs) Handles btn_Dupliquer.Click
        f_Detail(Enumerations.e_ModeSaisie.Duplication)
    End Sub

    ''' <summary>
    ''' Also handles a double-click on the configuration grid, which opens the selected
    ''' configuration read-only.
    ''' </summary>
    Private Sub btn_Consulter_Click(sender As Object, e As EventArgs) Handles btn_Consulter.Click, grd_Configurations.DoubleClick
        f_Detail(Enumerations.e_ModeSaisie.Consultation)
    End Sub

    Private Sub btn_Modifier_Click(sender As Object, e As EventArgs) Handles btn_Modifier.Click
        f_Detail(Enumerations.e_ModeSaisie.Modification)
    End Sub

    Private Sub btn_Supprimer_Click(sender As Object, e As EventArgs) Handles btn_Supprimer.Click
        f_Detail(Enumerations.e_ModeSaisie.Suppression)
    End Sub

    ''' <summary>
    ''' Backs up the selected configuration once into a folder the user picks. Nothing happens
    ''' without a selection or when the folder dialog is not closed with OK.
    ''' </summary>
    Private Sub btn_SauvegardeImmediate_Click(sender As Object, e As EventArgs) Handles btn_SauvegardeImmediate.Click
        Dim intId As Integer = f_IdSelectionne()
        If intId = 0 Then Exit Sub
        Using dlg As New FolderBrowserDialog
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            ' The result only picks which message is shown. Failure details are left to the
            ' journal, which the refresh after the dialog reloads.
            Dim blnSucces As Boolean = _oBag.Sauvegarde(intId, True, dlg.SelectedPath)
            Me.Cursor = Cursors.Default
            If blnSucces Then
                MsgBox(_oBag.Localisation.GetText(e_sLoc.Tous, "_#0147", "Sauvegarde ponctuelle de la base terminée avec succès"), MsgBoxStyle.Information, btn_SauvegardeImmediate.Text)
            Else
                MsgBox(_oBag.Localisation.GetText(e_sLoc.Tous, "_#0131", "Une erreur est survenue lors de l'exécution de la sauvegarde, Veuillez lire le journal de la configuration."), MsgBoxStyle.Critical, btn_SauvegardeImmediate.Text)
            End If
        End Using
        f_Rafraichir()
    End Sub

    Private Sub btn_Preferences_Click(sender As Object, e As EventArgs) Handles btn_Preferences.Click
        Using frm As New frm_Preferences(_oBag)
            frm.Formulaire_Configurer()
            frm.StartPosition = FormStartPosition.CenterParent
            frm.ShowDialog(Me)
        End Using
        f_Rafraichir()
    End Sub

    Private Sub btn_EffacerJournal_Click(sender As Object, e As EventArgs) Handles btn_EffacerJournal.Click
        ' Only a Yes answer clears the journal; the refresh then empties the grid.
        If MsgBox(_oBag.Localisation.GetText(e_sLoc.Tous, "_#0067", "Effacer tous les évènements du journal ?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, btn_EffacerJournal.Text) = MsgBoxResult.Yes Then
            _oBag.Journal.Efface_Journal()
            f_Rafraichir()
        End If
    End Sub

    Private Sub btn_Quitter_Click(sender As Object, e As EventArgs) Handles btn_Quitter.Click
        Me.Close()
    End Sub

    Private Sub grd_Journal_DoubleClick(sender As Object, e As EventArgs) Handles grd_Journal.DoubleClick
        ' The row index is checked against the view's count because it is a position in the sorted
        ' view. The guard also covers a double-click before any data is bound.
        If _dvJournal Is Nothing OrElse grd_Journal.CurrentRowIndex < 0 OrElse grd_Journal.CurrentRowIndex >= _dvJournal.Count Then Exit Sub
        Using frm As New frm_VisuJournal(_oBag)
            ' The cast to EvenementsRow requires the journal's Evenements table to be the typed
            ' dsJournal table.
            frm.Formulaire_Configurer(CType(_dvJournal(grd_Journal.CurrentRowIndex).Row, dsJournal.EvenementsRow))
            frm.StartPosition = FormStartPosition.CenterParent
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub col_Logiciel_CellFormat(sender As Object, e As VSFormatCellEventArgs) Handles col_Logiciel.CellFormat
        Dim colConfigs As claCollectionConfiguration = CType(grd_Configurations.DataSource, claCollectionConfiguration)
        ' Replaces the raw Logiciel value with the bag's text for that enumeration value. Rows
        ' past the end of the collection keep their text.
        If e.Row < colConfigs.Count Then e.NewText = _oBag.getTextEnumeration(CType(colConfigs.Item(e.Row), claConfiguration).Logiciel)
    End Sub

    ''' <summary>
    ''' Errors show the error icon, warnings the warning icon, everything else the information one.
    ''' </summary>
    Private Sub col_Niveau_CellFormat(sender As Object, e As VSFormatCellEventArgs) Handles col_Niveau.CellFormat
        ' e.Row is a position in the view; a row past its end gets no image index from this
        ' handler.
        If e.Row >= _dvJournal.Count Then Exit Sub
        ' Indexes 0, 1 and 2 are positions in img_Niveaux, so that list must keep the order
        ' information, warning, error. For example, a Critique event gets index 2.
        Select Case CType(_dvJournal(e.Row)("Niveau"), e_NiveauLog)
            Case e_NiveauLog.Erreur, e_NiveauLog.Critique
                e.ImageIndex = 2
            Case e_NiveauLog.Avertissement
                e.ImageIndex = 1
            Case Else
                e.ImageIndex = 0
        End Select
    End Sub

End Class
