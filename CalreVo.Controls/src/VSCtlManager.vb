Imports System.Drawing.Printing

''' <summary>
''' Prints data-entry controls at their screen positions and validates text boxes. The instance
''' keeps the page being drawn in _ePrint, so each call to Imprimer_Controles_DataBox retargets
''' every later drawing call.
''' </summary>
Public Class VSCtlManager
    ' Variables objet
    Private _ePrint As PrintPageEventArgs 'Evenement d'impression
    Public Sub New()

    End Sub

    ' Méthode d'impression de contrôles par collection
    Public Sub f_Imprimer_Collection_Controles_DataBox(ByVal p_Controls As Control.ControlCollection, _
                                                       ByVal p_Origine As Point, _
                                                       ByVal p_Imprimer_Labels As Boolean)
        Dim eControl As Control
        Dim nOrigine As Point

        ' Type tests run in order, so a VSTextBox, VSDateTimeBox, VSComboBox or VSCheckBox is
        ' printed as one box and its children are never walked. A Label skipped because labels
        ' are off is not walked either. An invisible control hides its whole subtree.
        For Each eControl In p_Controls

            'Si le control est visible
            If eControl.Visible = True Then
                'Si ce controle est un label on l'imprime
                If TypeOf eControl Is Label Then
                    If p_Imprimer_Labels = True Then
                        Imprimer_Controle_Label(eControl, p_Origine)
                    End If

                    'Si ce contrôle est une VSTextBox on l'imprime
                ElseIf TypeOf eControl Is VSTextBox Then
                    Imprimer_Controle_VSTextBox(eControl, p_Origine)
                    'Si ce controle est une DateTimeBox on l'imprime
                ElseIf TypeOf eControl Is VSDateTimeBox Then
                    Imprimer_Controle_VSDataDateTimeBox(eControl, p_Origine)
                    'Si ce controle est une ComboBox on l'imprime
                ElseIf TypeOf eControl Is VSComboBox Then
                    Imprimer_Controle_VSDataComboBox(eControl, p_Origine)
                    'Si ce controle est une CheckBox on l'imprime
                ElseIf TypeOf eControl Is VSCheckBox Then
                    ' Containers add their own Left and Top to the origin, so child positions
                    ' add up. A panel at (10, 20) printed from origin (50, 100) places its
                    ' children relative to (60, 120).
                    Imprimer_Controle_VSDataCheckBox(eControl, p_Origine)
                    'Sinon si ce contrôle possède des enfants on appel récursivement sa collection
                ElseIf eControl.HasChildren = True Then
                    'On calcule l'origine d'impression du controle
                    nOrigine = New Point(p_Origine.X + eControl.Left, p_Origine.Y + eControl.Top)
                    'On imprime récursivement la collection
                    f_Imprimer_Collection_Controles_DataBox(eControl.Controls, _
                                                           nOrigine, p_Imprimer_Labels)
                End If
            End If
        Next
    End Sub
    Public Sub Imprimer_Controle_Label(ByVal p_Label As Label, ByVal p_Origine As Point)
        Dim rLabel As New Rectangle
        Dim eStringFormat As New StringFormat
        'On met les données au format du rapport
        rLabel.X = p_Origine.X + p_Label.Left
        rLabel.Y = p_Origine.Y + p_Label.Top
        rLabel.Width = p_Label.Width
        rLabel.Height = p_Label.Height
        'Si le label doit être aligé à gauche on l'aligne
        Select Case p_Label.TextAlign
            ' Maps the horizontal part of ContentAlignment to StringAlignment: left is Near,
            ' centre is Center, right is Far.
            Case ContentAlignment.BottomLeft, ContentAlignment.TopLeft, ContentAlignment.MiddleLeft
                eStringFormat.Alignment = StringAlignment.Near
            Case ContentAlignment.BottomCenter, ContentAlignment.TopCenter, ContentAlignment.MiddleCenter
                eStringFormat.Alignment = StringAlignment.Center
            Case ContentAlignment.BottomRight, ContentAlignment.TopRight, ContentAlignment.MiddleRight
                eStringFormat.Alignment = StringAlignment.Far
        End Select
        'Si le label doit être aligé en bas on l'aligne
        Select Case p_Label.TextAlign
            ' Maps the vertical part: top is Near, middle is Center, bottom is Far.
            Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                eStringFormat.LineAlignment = StringAlignment.Far
            Case ContentAlignment.TopCenter, ContentAlignment.TopLeft, ContentAlignment.TopRight
                eStringFormat.LineAlignment = StringAlignment.Near
            Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft
                eStringFormat.LineAlignment = StringAlignment.Center
        End Select
        'Colorie le BackGround
        With _ePrint
            ' The background is filled before the text so the text is drawn on top.
            Using brush As New SolidBrush(p_Label.BackColor)
                .Graphics.FillRectangle(brush, rLabel)
            End Using
            Using brush2 As New SolidBrush(p_Label.ForeColor)
                .Graphics.DrawString(p_Label.Text, p_Label.Font, brush2, rLabel, eStringFormat)
            End Using
        End With

    End Sub
    ' Méthodes publiques
    Public Sub Imprimer_Controle_VSTextBox(ByVal p_TextBox As VSTextBox, ByVal p_Origine As Point)
        Dim nBoxLeft As Integer
        Dim nLinePen As Pen
        Dim nPAfter, nPBefore As Point
        Dim eStringFormat As StringFormat
        Dim rLabel As New Rectangle

        ' Objets graphiques pour impression
        Dim nBrush As New SolidBrush(p_TextBox.ForeColor)
        eStringFormat = New StringFormat

        ' Positionnement du label + valeur
        ' Si le boxleft est supérieur à -1 c'est défini
        If p_TextBox.BoxLeft > -1 Then
            nBoxLeft = p_TextBox.BoxLeft
        Else
            nBoxLeft = p_TextBox.Width - p_TextBox.BoxWidth
        End If
        ' Définition du rectangle principal
        rLabel.X = p_Origine.X + p_TextBox.Left
        rLabel.Y = p_Origine.Y + p_TextBox.Top
        rLabel.Width = nBoxLeft
        rLabel.Height = p_TextBox.Height
        With eStringFormat
            .Trimming = StringTrimming.EllipsisCharacter
            ' Labels stay on one line and are trimmed with an ellipsis when they overflow the
            ' label width (nBoxLeft).
            .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            .Alignment = p_TextBox.LabelAlignment
            ' A multiline box keeps its label level with the first line of text rather than
            ' centred on the whole height.
            If p_TextBox.Multiline Then
                .LineAlignment = StringAlignment.Near
            Else
                .LineAlignment = StringAlignment.Center
            End If
        End With
        ' Impression du label
        If nBoxLeft > 0 And p_TextBox.LabelText.Length > 0 Then
            _ePrint.Graphics.DrawString(p_TextBox.LabelText, p_TextBox.Font, nBrush, rLabel, eStringFormat)
        End If
        ' Impression du souligné du label
        If p_TextBox.LabelUnderLine = True Then
            ' The underline runs the label width, 2 pixels above the control's bottom edge.
            nPAfter = New Point(rLabel.X, rLabel.Y + p_TextBox.Height - 2) ' Point gauche
            nPBefore = New Point(nPAfter.X + nBoxLeft, nPAfter.Y) ' Point droit
            nLinePen = New Pen(nBrush)
            If nBoxLeft > 0 Then
                _ePrint.Graphics.DrawLine(nLinePen, nPAfter, nPBefore)
            End If
            nLinePen.Dispose()
        End If
        ' Impression du symbole :
        If p_TextBox.LabelText.Length > 0 Then
            ' The colon goes in a 4-pixel-wide cell that ends 2 pixels before the box. With
            ' nBoxLeft 80 it covers x 74 to 78 of the control.
            rLabel.X = p_Origine.X + p_TextBox.Left + nBoxLeft - 6
            rLabel.Width = 4
            eStringFormat.Alignment = StringAlignment.Near
            If nBoxLeft > 0 And p_TextBox.LabelText.Length > 0 Then
                _ePrint.Graphics.DrawString(":", p_TextBox.Font, nBrush, rLabel, eStringFormat)
            End If
        End If

        ' Informations principales
        rLabel.X = p_Origine.X + p_TextBox.Left + nBoxLeft
        ' The value rectangle is 20 pixels wider than the box, giving the text more room
        ' before it is trimmed.
        rLabel.Width = p_TextBox.BoxWidth + 20
        ' Définition dujustify
        eStringFormat.Alignment = p_TextBox.TextAlign
        ' Si le controle est multiligne on l'imprime en multiligne
        If p_TextBox.Multiline Then
            eStringFormat.Trimming = StringTrimming.None
            eStringFormat.FormatFlags = StringFormatFlags.LineLimit Or StringFormatFlags.NoClip
        End If
        ' Impression de la donnée
        _ePrint.Graphics.DrawString(p_TextBox.Text, p_TextBox.Font, nBrush, rLabel, eStringFormat)
        ' Libère les ressources graphiques !!!
        nBrush.Dispose()
        eStringFormat.Dispose()
    End Sub

    Public Sub Imprimer_Controle_VSDataDateTimeBox(ByVal p_DateTimeBox As VSDateTimeBox, ByVal p_Origine As Point)
        Dim nBoxLeft As Integer
        Dim nLinePen As Pen
        Dim nPAfter, nPBefore As Point
        Dim eStringFormat As StringFormat
        Dim sTexte As String
        Dim rLabel As New Rectangle

        ' Objets graphiques pour impression
        Dim nBrush As New SolidBrush(p_DateTimeBox.ForeColor)
        eStringFormat = New StringFormat

        ' Positionnement du label + valeur
        ' Si le boxleft est supérieur à -1 c'est défini
        If p_DateTimeBox.BoxLeft > -1 Then
            nBoxLeft = p_DateTimeBox.BoxLeft
        Else
            nBoxLeft = p_DateTimeBox.Width - p_DateTimeBox.BoxWidth
        End If
        ' Définition du rectangle principal
        rLabel.X = p_Origine.X + p_DateTimeBox.Left
        rLabel.Y = p_Origine.Y + p_DateTimeBox.Top
        rLabel.Width = nBoxLeft
        rLabel.Height = p_DateTimeBox.Height
        With eStringFormat
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            .Alignment = p_DateTimeBox.LabelAlignment
            .LineAlignment = StringAlignment.Center
        End With
        ' Impression du label
        If nBoxLeft > 0 And p_DateTimeBox.LabelText.Length > 0 Then
            _ePrint.Graphics.DrawString(p_DateTimeBox.LabelText, p_DateTimeBox.Font, nBrush, rLabel, eStringFormat)
        End If
        ' Impression du souligné du label
        If p_DateTimeBox.LabelUnderLine = True Then
            nPAfter = New Point(rLabel.X, rLabel.Y + p_DateTimeBox.Height - 2) ' Point gauche
            nPBefore = New Point(nPAfter.X + nBoxLeft, nPAfter.Y) ' Point droit
            nLinePen = New Pen(nBrush)
            If nBoxLeft > 0 Then
                _ePrint.Graphics.DrawLine(nLinePen, nPAfter, nPBefore)
            End If
            nLinePen.Dispose()
        End If
        ' Impression du symbole :
        If p_DateTimeBox.LabelText.Length > 0 Then
            rLabel.X = p_Origine.X + p_DateTimeBox.Left + nBoxLeft - 6
            rLabel.Width = 4
            eStringFormat.Alignment = StringAlignment.Near
            If nBoxLeft > 0 And p_DateTimeBox.LabelText.Length > 0 Then
                _ePrint.Graphics.DrawString(":", p_DateTimeBox.Font, nBrush, rLabel, eStringFormat)
            End If
        End If
        'Si il y a une errreur sur la date, cela peut être due à une valeur = ""
        If p_DateTimeBox.IsNullDate = True Then
            nBrush.Dispose()
            eStringFormat.Dispose()
            Exit Sub
        End If

        ' Informations principales
        rLabel.X = p_Origine.X + p_DateTimeBox.Left + nBoxLeft
        ' Unlike the text box, the date value takes all the width to the right of the label.
        rLabel.Width = p_DateTimeBox.Width - nBoxLeft
        ' Définition dujustify
        eStringFormat.Alignment = p_DateTimeBox.TextAlign
        'On traite ici le cas d'"un format libre
        sTexte = ""
        ' "ddd" gives the abbreviated day name in the current culture. Date prints the date
        ' only, Time the time only, and any other type prints both separated by a space.
        If p_DateTimeBox.DayNameVisible = True Then
            sTexte &= p_DateTimeBox.BoxDate.ToString("ddd") & " "
        End If
        Select Case p_DateTimeBox.BoxDataType
            Case eDateTimeBoxDataType.Date
                sTexte &= p_DateTimeBox.BoxDate.ToShortDateString

            Case eDateTimeBoxDataType.Time
                sTexte &= p_DateTimeBox.BoxDate.ToShortTimeString

            Case Else
                sTexte &= p_DateTimeBox.BoxDate.ToShortDateString & " " & p_DateTimeBox.BoxDate.ToShortTimeString

        End Select

        ' Impression de la donnée
        _ePrint.Graphics.DrawString(sTexte, p_DateTimeBox.Font, nBrush, rLabel, eStringFormat)
        ' Libère les ressources graphiques !!!
        nBrush.Dispose()
        eStringFormat.Dispose()
    End Sub

    Public Sub Imprimer_Controle_VSDataComboBox(ByVal p_ComboBox As VSComboBox, ByVal p_Origine As Point)
        Dim nBoxLeft As Integer
        Dim nLinePen As Pen
        Dim nPAfter, nPBefore As Point
        Dim eStringFormat As StringFormat
        Dim rLabel As New Rectangle

        ' Objets graphiques pour impression
        Dim nBrush As New SolidBrush(p_ComboBox.ForeColor)
        eStringFormat = New StringFormat

        ' Positionnement du label + valeur
        ' Si le boxleft est supérieur à -1 c'est défini
        If p_ComboBox.BoxLeft > -1 Then
            nBoxLeft = p_ComboBox.BoxLeft
        Else
            nBoxLeft = p_ComboBox.Width - p_ComboBox.BoxWidth
        End If
        ' Définition du rectangle principal
        rLabel.X = p_Origine.X + p_ComboBox.Left
        rLabel.Y = p_Origine.Y + p_ComboBox.Top
        rLabel.Width = nBoxLeft
        rLabel.Height = p_ComboBox.Height
        With eStringFormat
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            .Alignment = p_ComboBox.LabelAlignment
            .LineAlignment = StringAlignment.Center
        End With
        ' Impression du label
        If nBoxLeft > 0 And p_ComboBox.LabelText.Length > 0 Then
            _ePrint.Graphics.DrawString(p_ComboBox.LabelText, p_ComboBox.Font, nBrush, rLabel, eStringFormat)
        End If
        ' Impression du souligné du label
        If p_ComboBox.LabelUnderLine = True Then
            nPAfter = New Point(rLabel.X, rLabel.Y + p_ComboBox.Height - 2) ' Point gauche
            nPBefore = New Point(nPAfter.X + nBoxLeft, nPAfter.Y) ' Point droit
            nLinePen = New Pen(nBrush)
            If nBoxLeft > 0 Then
                _ePrint.Graphics.DrawLine(nLinePen, nPAfter, nPBefore)
            End If
            nLinePen.Dispose()
        End If
        ' Impression du symbole :
        If p_ComboBox.LabelText.Length > 0 Then
            rLabel.X = p_Origine.X + p_ComboBox.Left + nBoxLeft - 6
            rLabel.Width = 4
            eStringFormat.Alignment = StringAlignment.Near
            If nBoxLeft > 0 And p_ComboBox.LabelText.Length > 0 Then
                _ePrint.Graphics.DrawString(":", p_ComboBox.Font, nBrush, rLabel, eStringFormat)
            End If
        End If

        ' Informations principales
        rLabel.X = p_Origine.X + p_ComboBox.Left + nBoxLeft
        ' The combo value is always left-aligned within BoxWidth, whatever the control's
        ' alignment.
        rLabel.Width = p_ComboBox.BoxWidth
        ' Définition dujustify
        eStringFormat.Alignment = StringAlignment.Near

        ' Impression de la donnée
        _ePrint.Graphics.DrawString(CStr(p_ComboBox.SelectedDisplayMember), p_ComboBox.Font, nBrush, rLabel, eStringFormat)
        ' Libère les ressources graphiques !!!
        nBrush.Dispose()
        eStringFormat.Dispose()
    End Sub

    Public Sub Imprimer_Controle_VSDataCheckBox(ByVal p_CheckBox As VSCheckBox, ByVal p_Origine As Point)
        Dim nLinePen As Pen
        Dim nPAfter, nPBefore As Point
        Dim eStringFormat As StringFormat
        Dim rLabel, rControl As New Rectangle

        ' Objets graphiques pour impression
        Dim nBrush As New SolidBrush(p_CheckBox.ForeColor)
        eStringFormat = New StringFormat

        ' Positionnement de la case à cocher
        rControl.X = p_Origine.X + p_CheckBox.Left
        ' The check glyph is 20 pixels wide at full control height, set 1 pixel down. An
        ' unchecked box is drawn Inactive (greyed) rather than Normal.
        rControl.Y = p_Origine.Y + p_CheckBox.Top + 1
        rControl.Width = 20
        rControl.Height = p_CheckBox.Height
        If p_CheckBox.Checked = True Then
            ControlPaint.DrawCheckBox(_ePrint.Graphics, rControl, ButtonState.Checked)
        Else
            ControlPaint.DrawCheckBox(_ePrint.Graphics, rControl, ButtonState.Inactive)
        End If
        ' Positionnement du Label
        rLabel.X = p_Origine.X + p_CheckBox.Left + 22
        rLabel.Y = p_Origine.Y + p_CheckBox.Top
        rLabel.Width = p_CheckBox.Width - 22
        rLabel.Height = p_CheckBox.Height
        'Propriétés d'impression
        With eStringFormat
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            .Alignment = p_CheckBox.LabelAlignment
            .LineAlignment = StringAlignment.Center
        End With
        'Impression du label
        _ePrint.Graphics.DrawString(p_CheckBox.LabelText, p_CheckBox.Font, nBrush, rLabel, eStringFormat)
        ' Impression du souligné du label
        If p_CheckBox.LabelUnderLine = True Then
            ' This underline sits 1 pixel below the control's bottom edge. The other boxes
            ' draw theirs 2 pixels above it.
            nPAfter = New Point(rLabel.X, rLabel.Y + p_CheckBox.Height + 1) ' Point gauche
            nPBefore = New Point(nPAfter.X + rLabel.Width, nPAfter.Y) ' Point droit
            nLinePen = New Pen(nBrush)
            _ePrint.Graphics.DrawLine(nLinePen, nPAfter, nPBefore)
            nLinePen.Dispose()
        End If

        ' Libère les ressources graphiques !!!
        nBrush.Dispose()
        eStringFormat.Dispose()
    End Sub

    ''' <summary>
    ''' Depth-first search that stops at the first VSTextBox whose DataEntryValidated is False.
    ''' An empty collection returns True. Only VSTextBox controls are tested, and their own
    ''' children are not searched.
    ''' </summary>
    Public Function Valider_Saisie_VSTextBox(ByVal p_Controls As Control.ControlCollection) As Boolean
        ' Variables objet
        Dim eControl As Control
        ' Retour de fonction
        Dim bRetour As Boolean
        bRetour = True

        For Each eControl In p_Controls
            ' Si ce contrôle est une VSTextBox et qu'il est en erreur on sort
            If TypeOf eControl Is VSTextBox Then
                If DirectCast(eControl, VSTextBox).DataEntryValidated = False Then
                    ' Quitte
                    bRetour = False
                    Exit For
                End If
                ' Sinon si ce contrôle possède des enfants on appel récursivement sa collection
            ElseIf eControl.HasChildren = True Then
                If Valider_Saisie_VSTextBox(eControl.Controls) = False Then
                    ' Quitte
                    bRetour = False
                    Exit For
                End If
            End If
        Next

        Return bRetour
    End Function
    ''' <summary>
    ''' Entry point for one printed page. It stores e first because every Imprimer_Controle_*
    ''' method draws on _ePrint.Graphics; calling those methods before this one has run raises a
    ''' NullReferenceException. p_Imprimer_Labels defaults to False, so plain labels are skipped
    ''' unless asked for.
    ''' </summary>
    Public Sub Imprimer_Controles_DataBox(ByVal e As PrintPageEventArgs, ByVal p_Controls As Control.ControlCollection, ByVal p_Origine As Point, Optional ByVal p_Imprimer_Labels As Boolean = False)
        _ePrint = e
        f_Imprimer_Collection_Controles_DataBox(p_Controls, p_Origine, p_Imprimer_Labels)
    End Sub

End Class
