Imports System.Drawing.Printing

''' <summary>
''' Shows the library's controls in one window, with a small table in a grid that can be
''' exported to CSV and a print preview of the window's data controls.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' The table name "Exemple" is also the MappingName of the grid's table style below; a DataGrid
    ''' applies a table style only when the names match.
    ''' </summary>
    Private ReadOnly _Table As New DataTable("Exemple")
    ''' <summary>
    ''' Used only by Print_Click, once for each page the preview asks for.
    ''' </summary>
    Private ReadOnly _Manager As New VSCtlManager

    Public Shared Sub Main()
        ' Must run before any control or window is created, so that the controls built in New get
        ' the visual styles.
        Application.EnableVisualStyles()
        Application.Run(New ExampleForm)
    End Sub

    Public Sub New()
        Text = "CalreVo.Controls"
        ClientSize = New Size(900, 560)

        Dim l_Text As New VSTextBox With {.LabelText = "Nom", .BoxText = "Dupont", .Location = New Point(10, 10), .Size = New Size(300, 20), .BoxWidth = 180}
        Dim l_Email As New VSEmailTextBox With {.LabelText = "E-mail", .BoxText = "jean@exemple.fr", .Location = New Point(10, 40), .Size = New Size(300, 20), .BoxWidth = 180}
        Dim l_Combo As New VSComboBox With {.LabelText = "Logiciel", .Location = New Point(10, 70), .Size = New Size(300, 22), .BoxWidth = 180}
        Dim l_Logiciels As New DataTable
        l_Logiciels.Columns.Add("Id", GetType(Integer))
        l_Logiciels.Columns.Add("Nom", GetType(String))
        l_Logiciels.Rows.Add(1, "Prosper")
        l_Logiciels.Rows.Add(2, "ReflexClient")
        l_Combo.DataSource = l_Logiciels
        l_Combo.DisplayMember = "Nom"
        l_Combo.ValueMember = "Id"
        ' Called only after DataSource, DisplayMember and ValueMember are set, so the two rows of
        ' l_Logiciels are already in the list.
        l_Combo.SelectFirstItem()
        Dim l_Language As New VSLanguageBox With {.LabelText = "Langue", .Location = New Point(10, 100), .Size = New Size(300, 22), .BoxWidth = 180}
        l_Language.Fill("fr-FR")
        Dim l_Date As New VSDateTimeBox With {.LabelText = "Date", .Location = New Point(10, 130), .Size = New Size(300, 20), .BoxDataType = eDateTimeBoxDataType.DateTime, .BoxDate = Now}
        Dim l_Check As New VSCheckBox With {.LabelText = "Active", .Checked = True, .Location = New Point(10, 160), .Size = New Size(300, 20)}
        Dim l_Flags As New VsFlagsCheckBoxes With {.Location = New Point(10, 190), .Size = New Size(420, 24), .BoxWidth = 45}
        For Each l_Day As String In {"Lu", "Ma", "Me", "Je", "Ve", "Sa", "Di"}
            ' The seven day boxes are added before SetValue below, in the order Lu to Di.
            l_Flags.Add(l_Day)
        Next
        ' 1 Or 4 Or 16 is 21, the value with bits 0, 2 and 4 set.
        l_Flags.SetValue(1 Or 4 Or 16)

        Dim l_Pad As New VSNotePad With {.LabelText = "Notes", .Location = New Point(450, 10), .Size = New Size(430, 160), .BoxWidth = 380, .BoxText = "Texte du bloc-notes"}
        Dim l_Rich As New VSRichTextBox With {.Location = New Point(450, 180), .Size = New Size(430, 60), .Text = "Texte enrichi"}
        Dim l_Pad2 As New VSColorPad With {.LabelText = "Couleur", .Location = New Point(10, 220), .Size = New Size(420, 30)}
        l_Pad2.Colors = New List(Of Color)({Color.Red, Color.Green, Color.Blue, Color.Gold})
        Dim l_Split As New VSColorSplitButton With {.Location = New Point(10, 260), .Size = New Size(120, 26)}
        l_Split.AddColor(Color.Red, "Rouge")
        l_Split.AddColor(Color.Blue, "Bleu")
        ' Called after both AddColor calls so the list is built from both colors.
        l_Split.BuildDropDownList()

        Dim l_Strip As New ToolStrip With {.Dock = DockStyle.Bottom}
        ' Mono's stacked drop-down layouts throw when they open; two columns give the Table layout.
        Dim l_Picker As New VSToolStripColorPickerButton With {.Text = "Couleurs", .ColumnCount = 2}
        l_Picker.Colors.AddRange({Color.Red, Color.Green, Color.Blue})
        ' Called only once Colors is filled, so the picker has its three colors.
        l_Picker.InitializeColorPicker()
        ' A clicked color recolors the selected text of l_Rich, or the text typed next at the
        ' caret when nothing is selected.
        AddHandler l_Picker.ColorClick, Sub(s, c) l_Rich.SelectionColor = c
        Dim l_Menu As New ToolStripDropDownButton("Zones")
        Dim l_Area As New VSToolStripAreaMenuItem With {.Text = "Zone", .Checked = True}
        l_Area.Area(0).Text = "A"
        l_Area.Area(1).Text = "B"
        l_Menu.DropDownItems.Add(l_Area)
        l_Strip.Items.AddRange({l_Picker, l_Menu})

        _Table.Columns.Add("Libelle", GetType(String))
        _Table.Columns.Add("Montant", GetType(Decimal))
        _Table.Columns.Add("Actif", GetType(Boolean))
        ' Values follow the column order Libelle, Montant, Actif. The D suffix makes the amounts
        ' Decimal, matching the Montant column.
        _Table.Rows.Add("Un", 10.5D, True)
        ' The grid shows this row's zero amount blank, because VSDataGridTextBoxColumn hides zeros
        ' by default.
        _Table.Rows.Add("Deux", 0D, False)
        Dim l_Grid As New VSDataGrid With {.Location = New Point(450, 250), .Size = New Size(430, 150), .DataSource = _Table}
        Dim l_Style As New DataGridTableStyle With {.MappingName = "Exemple"}
        l_Style.GridColumnStyles.Add(New VSDataGridTextBoxColumn(0) With {.MappingName = "Libelle", .HeaderText = "Libellé", .Width = 150})
        ' With the default 2 decimal digits the pattern is "0.00", so 10.5 shows as 10.50, using
        ' the current culture's decimal separator.
        l_Style.GridColumnStyles.Add(New VSDataGridTextBoxColumn(1) With {.MappingName = "Montant", .HeaderText = "Montant", .ColumnType = eTextBoxColumnType.Decimal, .Width = 100})
        ' True shows the checked icon, or its reversed form on the current row. False shows an
        ' unchecked icon, or nothing under solid grid lines.
        l_Style.GridColumnStyles.Add(New VSDataGridTextBoxColumn(2) With {.MappingName = "Actif", .HeaderText = "Actif", .ColumnType = eTextBoxColumnType.Boolean, .Width = 60})
        l_Grid.TableStyles.Add(l_Style)

        Dim l_Export As New Button With {.Text = "Export CSV", .Location = New Point(450, 410), .Size = New Size(120, 26)}
        AddHandler l_Export.Click, AddressOf Export_Click
        Dim l_Print As New Button With {.Text = "Aperçu", .Location = New Point(580, 410), .Size = New Size(120, 26)}
        AddHandler l_Print.Click, AddressOf Print_Click

        ' The print preview walks this same Controls collection, so a control left out here is
        ' neither shown nor printed.
        Controls.AddRange(New Control() {l_Text, l_Email, l_Combo, l_Language, l_Date, l_Check, l_Flags, l_Pad, l_Rich, l_Pad2, l_Split, l_Grid, l_Export, l_Print, l_Strip})
    End Sub

    Private Sub Export_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using l_Dialog As New SaveFileDialog With {.FileName = "exemple.csv"}
            ' A cancelled dialog returns before any file is opened.
            If l_Dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim l_Csv As New VSCtlCSVStreamWriter(l_Dialog.FileName, ";")
            ' No header line is written. Each row gives one line, with its values in column order
            ' and separated by ";".
            For Each l_Row As DataRow In _Table.Rows
                For Each l_Value As Object In l_Row.ItemArray
                    l_Csv.AddValue(l_Value)
                Next
                l_Csv.NewLine()
            Next
            l_Csv.Close()
        End Using
    End Sub

    Private Sub Print_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim l_Document As New PrintDocument
        ' Each page receives the form's Controls and the top-left corner of the page margins, and
        ' is drawn by the manager.
        AddHandler l_Document.PrintPage, Sub(s, p) _Manager.Imprimer_Controles_DataBox(p, Controls, p.MarginBounds.Location, True)
        l_Document.PrintController = New PreviewPrintController
        ' The Using block disposes the dialog once ShowDialog returns.
        Using l_Preview As New PrintPreviewDialog With {.Document = l_Document}
            l_Preview.ShowDialog(Me)
        End Using
    End Sub

End Class
