' Draws a label and lays out a row or grid of VSCheckBox children that together edit an Integer
' bit mask. Add gives each box a power-of-two Tag and a sequential TabIndex, keeps it in
' _tabChecks and hooks its CheckedChanged; SetValue and GetValue map between the mask and the
' Checked states. Boxes are not positioned when added: each paint recomputes the scale factors
' from the parent form, repositions every box and redraws the label, so property setters only
' invalidate. User clicks raise ValueChange, while SetValue suppresses it through a shared flag.
Option Explicit On 
Imports System.ComponentModel

Partial Public Class VsFlagsCheckBoxes

#Region "Membres privés"

    ''' <summary>
    ''' Serves both as the label width and as the x-offset of the first check box.
    ''' </summary>
    Private _BoxLeft As Integer = 100
    Private _BoxWidth As Integer = 100
    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment
    Private _LabelFormat As StringFormat
    Private _LabelUnderline As Boolean = True
    Private _LabelFont As Font
    Private _LineColor As Color

    Private _ReadOnly As Boolean = False
    ''' <summary>
    ''' Number of boxes added since the last Clear; gives the next TabIndex and the default bit
    ''' number.
    ''' </summary>
    Private _CheckBoxCount As Integer = 0
    Private _MultiLigne As Boolean = False
    Private _NbColonnes As Short = 1

    ''' <summary>
    ''' Keyed by TabIndex, so multi-line layout walks the boxes in the order they were added.
    ''' </summary>
    Private _tabChecks As SortedList(Of Integer, VSCheckBox) = New SortedList(Of Integer, VSCheckBox)


    ''' <summary>
    ''' Multipliers applied to box width and row height; reset on each paint by f_Init_ScaleFactor.
    ''' </summary>
    Private _XScaleFactor As Single = 1.0!
    Private _YScaleFactor As Single = 1.0!

    Public Event ValueChange(ByRef sender As Object, ByRef e As EventArgs)
#End Region

#Region "Constructors"

    Public Sub New()

        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        InitializeProperties()

    End Sub

    Private Sub InitializeProperties()

        ' Double buffering with all painting done in OnPaint avoids flicker when the boxes are
        ' repositioned on each paint.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        ' Create the appropriate fonts
        _LabelFormat = New StringFormat
        _LabelAlignment = StringAlignment.Near
        _LabelFont = Me.Font

        With _LabelFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With

        _LineColor = SystemColors.Window
        _blnValueSet = False
    End Sub



#End Region

#Region "Properties"

    <System.ComponentModel.DefaultValue("")> _
      <System.ComponentModel.Description("Texte du libellé devant la boite de saisie de la valeur.")> _
      <System.ComponentModel.Category("Libellé")> _
      <System.ComponentModel.Localizable(True)> _
    Public Property LabelText() As String
        Get
            Return Me._LabelText
        End Get
        Set(ByVal value As String)
            _LabelText = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category("Libellé")> _
      <System.ComponentModel.Description("Alignement horizontal du libellé.")> _
      <System.ComponentModel.DefaultValue(GetType(System.Drawing.StringAlignment), "Near")> _
    Public Property LabelAlignment() As StringAlignment
        Get
            Return Me._LabelAlignment
        End Get
        Set(ByVal value As StringAlignment)
            Me._LabelAlignment = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Fonte du libellé.")> _
      <System.ComponentModel.Category("Libellé")> _
      <DefaultValue("")> _
    Public Property LabelFont() As System.Drawing.Font
        Get
            Return Me._LabelFont
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me._LabelFont = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category("Box"), _
      System.ComponentModel.Description("Position gauche de la partie 'boite' du controle."), _
      System.ComponentModel.DefaultValue(100)> _
   Public Property BoxLeft() As Integer
        Get
            Return Me._BoxLeft
        End Get
        Set(ByVal value As Integer)
            Me._BoxLeft = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Localizable(True), _
        System.ComponentModel.Category("Box"), _
        System.ComponentModel.Description("Largeur de la partie 'combo' du controle."), _
        System.ComponentModel.DefaultValue(100)> _
     Public Overloads Property BoxWidth() As Integer
        Get
            Return Me._BoxWidth
        End Get
        Set(ByVal value As Integer)
            Me._BoxWidth = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Read-only is done by disabling the whole control, which also makes f_DrawLabel draw the
    ''' label in GrayText.
    ''' </summary>
    <System.ComponentModel.DefaultValue(False), _
        System.ComponentModel.Description("indique si le combobox est en lecture seule."), _
        System.ComponentModel.Category("Box")> _
     Public Shadows Property [ReadOnly]() As Boolean
        Get
            Return Me._ReadOnly
        End Get
        Set(ByVal value As Boolean)
            Me._ReadOnly = value
            Me.Enabled = Not (value)
            Me.SetStyle(System.Windows.Forms.ControlStyles.Selectable, Not (value))
        End Set
    End Property

#Region "Couleurs"

    <System.ComponentModel.Category("Couleurs")> _
      <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "Window")> _
      <System.ComponentModel.Description("Indique la couleur de la ligne sous le libellé.")> _
    Public Property LineColor() As System.Drawing.Color
        Get
            Return Me._LineColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me._LineColor = value
        End Set
    End Property
#End Region

    <System.ComponentModel.Category("Libellé"), _
        System.ComponentModel.DefaultValue(True), _
        System.ComponentModel.Description("Indique si le libellé doit être souligné.")> _
       Public Property LabelUnderLine() As Boolean
        Get
            Return Me._LabelUnderline
        End Get
        Set(ByVal value As Boolean)
            _LabelUnderline = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(False), _
        System.ComponentModel.Description("Indique si les checkBox sont fichable sur plusieurs lignes."), _
        System.ComponentModel.Category("Box")> _
       Public Overloads Property MultiLignes() As Boolean
        Get
            Return Me._MultiLigne
        End Get
        Set(ByVal value As Boolean)
            If _MultiLigne <> value Then
                _MultiLigne = value

                Me.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Used only when MultiLignes is True, as the number of boxes per row.
    ''' </summary>
    <System.ComponentModel.DefaultValue(True), _
        System.ComponentModel.Category("Box"), _
        System.ComponentModel.Description("Indique si le nombre de colonnes sur lesquelles on affiche les checkBox .")> _
       Public Overloads Property NombreColonnes() As Short
        Get
            Return Me._NbColonnes
        End Get
        Set(ByVal value As Short)
            If _NbColonnes <> value Then
                _NbColonnes = value

                Me.Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Compares the parent form's current scale dimensions with the base ones: in Dpi mode at 120
    ''' DPI the factor is 120 / 96 = 1.25, so a BoxWidth of 100 lays each box out 125 pixels wide.
    ''' Without a parent form, or in other modes, the factor stays 1.
    ''' </summary>
    Private Sub f_Init_ScaleFactor()
        If (Me.ParentForm Is Nothing) OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
            _XScaleFactor = 1.0!
            _YScaleFactor = 1.0!
        Else
            If Me.ParentForm.AutoScaleMode = AutoScaleMode.Font Then
                'ratio de mise à l'echelle par rapport à la police courante par défaut.
                _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 6.0!
                _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 13.0!
            ElseIf Me.ParentForm.AutoScaleMode = AutoScaleMode.Dpi Then
                _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 96.0!
                _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 96.0!
            Else
                _XScaleFactor = 1.0!
                _YScaleFactor = 1.0!
            End If
        End If
    End Sub

    ''' <summary>
    ''' The label fills a rectangle BoxLeft wide and 22 pixels high at the top left, vertically
    ''' centred and trimmed with an ellipsis on one line.
    ''' </summary>
    Private Sub f_DrawLabel(ByVal g As System.Drawing.Graphics)

        Dim l_BrushToUse As SolidBrush
        Dim l_LabelRect As Rectangle = New Rectangle()

        If Me.Enabled Then
            l_BrushToUse = New SolidBrush(Me.ForeColor)
        Else
            l_BrushToUse = New SolidBrush(SystemColors.GrayText)
        End If

        l_LabelRect.X = 0
        l_LabelRect.Y = 0
        l_LabelRect.Width = _BoxLeft
        l_LabelRect.Height = 22
        _LabelFormat.Alignment = _LabelAlignment

        g.DrawString(_LabelText, _LabelFont, l_BrushToUse, l_LabelRect, _LabelFormat)

        l_BrushToUse.Dispose()
        ' The underline runs across the label width at y = 21, the last pixel row of the label
        ' rectangle.
        If _LabelUnderline Then
            'dessine un filet sous le libellé
            Dim p1, p2 As Point
            p1 = New Point(0, l_LabelRect.Height - 1)
            p2 = New Point(l_LabelRect.Width, l_LabelRect.Height - 1)
            Dim p As New Pen(_LineColor)
            g.DrawLine(p, p1, p2)
            p.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Positions come from TabIndex, not from the order of the children. On one line each box sits
    ''' at BoxLeft + width × TabIndex, and rows are 22 pixels times the vertical scale apart.
    ''' </summary>
    Private Sub f_SetButtonsBounds()
        Dim l_Width As Integer = CInt(_BoxWidth * _XScaleFactor)
        If Not _MultiLigne Then
            ' Each child is cast to VSCheckBox, so this loop expects only check boxes among the
            ' children.
            For Each l_vsCB As VSCheckBox In Me.Controls
                l_vsCB.Location = New Point(_BoxLeft + l_Width * l_vsCB.TabIndex, 2)
                l_vsCB.Size = New Size(l_Width, 20)
            Next
        Else
            Dim l_ColumnIndex As Integer = 0
            Dim l_RowIndex As Integer = 0
            For Each l_vsCB As VSCheckBox In _tabChecks.Values
                Dim l_Location As Point = New Point(_BoxLeft + l_Width * (l_vsCB.TabIndex - l_ColumnIndex), CInt(2 + 22 * _YScaleFactor * l_RowIndex))
                ' Starts a new row once NombreColonnes boxes sit on the current one. For example,
                ' with 2 columns, width 100 and BoxLeft 100, TabIndex 0 and 1 land at x 100 and
                ' 200 on row 0. TabIndex 2 gives 2 - 2 >= 0, so row 1 starts at x 100, y 24, and
                ' TabIndex 3 follows at x 200.
                If (l_vsCB.TabIndex - _NbColonnes) >= l_ColumnIndex Then
                    'Go to nex line
                    l_ColumnIndex = l_vsCB.TabIndex
                    l_RowIndex += 1
                    l_Location = New Point(_BoxLeft + l_Width * (l_vsCB.TabIndex - l_ColumnIndex), CInt(2 + 22 * _YScaleFactor * l_RowIndex))
                End If
                l_vsCB.Location = l_Location
                l_vsCB.Size = New Size(l_Width, 20)
            Next
        End If

    End Sub
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Disposes children from the last one down while the collection still holds them, then resets
    ''' the counter so the next Add starts again at TabIndex 0 and bit 0.
    ''' </summary>
    Public Sub Clear()

        For i As Integer = Me.Controls.Count - 1 To 0 Step -1
            Me.Controls(i).Dispose()
        Next
        Me.Controls.Clear()
        _tabChecks.Clear()
        _CheckBoxCount = 0

    End Sub

    ''' <summary>
    ''' Uses the next sequential index as the bit number, so boxes added this way map to 1, 2, 4, 8
    ''' and so on.
    ''' </summary>
    Public Overloads Sub Add(ByVal p_Texte As String)
        Add(p_Texte, _CheckBoxCount)
    End Sub
    ''' <summary>
    ''' TabIndex stays sequential whatever p_bit is, so Add("A", 3) as the first box gets TabIndex 0
    ''' and Tag 8. Bits 0 to 30 fit in an Integer; a higher bit overflows the conversion.
    ''' </summary>
    Public Overloads Sub Add(ByVal p_Texte As String, ByVal p_bit As Integer)

        Dim l_vsCB As New VSCheckBox

        l_vsCB.Name = "VsCheckBox"
        l_vsCB.LabelText = p_Texte
        l_vsCB.TabIndex = _CheckBoxCount
        l_vsCB.Tag = CType(Math.Pow(2.0#, p_bit), Integer)
        l_vsCB.Checked = False

        Me.Controls.Add(l_vsCB)
        AddHandler l_vsCB.CheckedChanged, AddressOf f_CheckChange
        Me._tabChecks.Add(l_vsCB.TabIndex, l_vsCB)
        _CheckBoxCount += 1

    End Sub

    ''' <summary>
    ''' True only while SetValue runs, so f_CheckChange does not raise ValueChange for changes made
    ''' by code.
    ''' </summary>
    Private _blnValueSet As Boolean

    ''' <summary>
    ''' Checks each box whose Tag bit is set in p_Flags: a value of 5 checks the boxes tagged 1 and
    ''' 4 and unchecks all others.
    ''' </summary>
    Public Sub SetValue(ByVal p_Flags As Integer)
        _blnValueSet = True
        For Each l_vsCB As VSCheckBox In Me.Controls
            l_vsCB.Checked = (((p_Flags And l_vsCB.Tag) > 0))
        Next
        _blnValueSet = False
    End Sub

    ''' <summary>
    ''' ORs the Tags of the checked boxes; with no boxes or none checked the result is 0.
    ''' </summary>
    Public Function GetValue() As Integer
        GetValue = 0
        For Each l_vsCB As VSCheckBox In Me.Controls
            If l_vsCB.Checked Then
                GetValue = GetValue Or l_vsCB.Tag
            End If
        Next
    End Function

    ''' <summary>
    ''' Sets the control width from a base width scaled by the parent form's current factor.
    ''' </summary>
    Public Sub SetNewWidth(ByVal p_Width As Integer)
        f_Init_ScaleFactor()
        Me.Width = CInt(p_Width * _XScaleFactor)
    End Sub
#End Region

#Region "Event Redefined"

    ''' <summary>
    ''' Order matters: scale factors must be current before the boxes are positioned, and the label
    ''' is drawn before the base paint raises Paint.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)

        ' Gives the designer a visible placeholder box; it is added during painting and so is laid
        ' out in the same pass.
        If DesignMode AndAlso (Me.Controls.Count = 0) Then Me.Add("CheckBox1")
        f_Init_ScaleFactor()
        f_SetButtonsBounds()
        f_DrawLabel(pe.Graphics)
        MyBase.OnPaint(pe)

    End Sub

    ''' <summary>
    ''' Invalidating is enough here because OnPaint recomputes the whole layout.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)

        Me.Invalidate()
        ' Pas d'appel à MyBase.OnResize : ça fait scintiller le controle

    End Sub
#End Region

#Region "Event local"
    Private Sub f_CheckChange(ByVal sender As Object, ByVal e As EventArgs)
        If _blnValueSet Then Exit Sub
        RaiseEvent ValueChange(Me, e)
    End Sub

    ''' <summary>
    ''' Detaches f_CheckChange from each child whose exact type is VSCheckBox; subclasses of
    ''' VSCheckBox are skipped by the type comparison.
    ''' </summary>
    Protected Sub f_Remove_Handlers()

        If Not IsDisposed AndAlso Me.Controls IsNot Nothing Then
            For Each l_Ctrl As Windows.Forms.Control In Me.Controls
                If l_Ctrl.[GetType]() Is GetType(VSCheckBox) Then
                    RemoveHandler TryCast(l_Ctrl, VSCheckBox).CheckedChanged, AddressOf Me.f_CheckChange
                End If
            Next
        End If

    End Sub
#End Region

End Class
