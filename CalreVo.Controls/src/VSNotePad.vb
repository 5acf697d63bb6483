' A composite WinForms control that draws a caption on its left and hosts a rich-text editor
' (VsRichTextBox1 inside pan_Box) with a formatting toolbar. The property setters store layout and
' colour settings in private fields and call Invalidate. OnPaint then recomputes the scale factor,
' repositions pan_Box and draws the caption, so the layout follows every property change and
' resize. The toolbar ts_NotePad replaces the placeholder label lbl_ToolBar while the editor has
' focus, unless ShowAlwaysToolBar keeps the toolbar shown. Content moves through BoxText and
' BoxRtf, which remember whether the last value assigned was plain text so that BoxRtf can return
' plain text while it is unchanged; BindData binds BoxRtf to a data source.
Imports System.ComponentModel
Public Class VSNotePad

#Region "Module declarations"

#Region "Constructor"
    ''' <summary>
    ''' InitializeProperties must run after InitializeComponent, because it sets properties on the
    ''' child controls that InitializeComponent creates (lbl_ToolBar, ts_NotePad, VsRichTextBox1 and
    ''' the two colour buttons).
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        InitializeProperties()
    End Sub

    ''' <summary>
    ''' Sets the defaults that the field declarations leave out. The control starts with the toolbar
    ''' hidden and the placeholder label shown, which matches an editor that does not have focus.
    ''' </summary>
    Private Sub InitializeProperties()
        _LabelFormat = New StringFormat
        _LabelAlignment = StringAlignment.Near
        ' The caption font is taken from the control's font once, at construction. Later changes
        ' to Font do not reach the caption unless LabelFont is also set.
        _LabelFont = Me.Font
        With _LabelFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            ' Long captions are cut to a single line ending in an ellipsis instead of wrapping.
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
        _ToolTip.AutomaticDelay = 200
        _ToolTip.ShowAlways = True
        _ToolTip.IsBalloon = True
        lbl_ToolBar.Text = ""
        _LineColor = SystemColors.Window
        _BoxBackColor = Color.White
        _BoxRoBackColor = Color.LemonChiffon
        _BoxForeColor = Color.Black
        _ReadOnly = False
        VsRichTextBox1.AllowDrop = True
        _ShowAlwaysToolBar = False
        ts_NotePad.Visible = False
        lbl_ToolBar.Visible = True
        ' Must come after _BoxBackColor and _BoxForeColor are assigned, because those values
        ' become the first swatch of each palette.
        f_Initialiser_ColorPicker()
    End Sub

    ''' <summary>
    ''' Rebuilds both colour palettes. The first entry is the current box back or fore colour, so a
    ''' selection can be returned to the default. Five fixed colours follow. BoxBackColor and
    ''' BoxForeColor call this again whenever they change.
    ''' </summary>
    Private Sub f_Initialiser_ColorPicker()
        With btn_BackColor.Colors
            .Clear()
            .Add(_BoxBackColor)
            .Add(Color.Yellow)
            .Add(Color.Orange)
            .Add(Color.LightGreen)
            .Add(Color.Cyan)
            .Add(Color.LightPink)
        End With
        btn_BackColor.InitializeColorPicker()

        With btn_ForeColor.Colors
            .Clear()
            .Add(_BoxForeColor)
            .Add(Color.Gray)
            .Add(Color.Blue)
            .Add(Color.Red)
            .Add(Color.DarkOrange)
            .Add(Color.Green)
        End With
        btn_ForeColor.InitializeColorPicker()


    End Sub
#End Region

#Region "Declarations"
    ''' <summary>
    ''' A value of -1 means no explicit left edge. f_Position_Composants then right-aligns the box,
    ''' or puts it at 0 when the control is docked to Fill.
    ''' </summary>
    Private _BoxLeft As Int32 = -1
    ''' <summary>
    ''' Given in unscaled units and multiplied by _XScaleFactor before use, as is _BoxLeft.
    ''' </summary>
    Private _BoxWidth As Int32 = 100
    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment
    Private _LabelFormat As StringFormat
    Private _LabelUnderline As Boolean = True
    Private _LabelFont As Font
    Private _BoxBackColor As Color
    Private _BoxRoBackColor As Color
    Private _BoxForeColor As Color
    Private _LineColor As Color
    Private _AutoScaling As Boolean = True
    Private _ReadOnly As Boolean = False
    Private _ShowAlwaysToolBar As Boolean = False
    ''' <summary>
    ''' Counts the buttons added through AddButton.
    ''' </summary>
    Private _cptAddedButtons As Integer = 0

    ''' <summary>
    ''' Snapshot of the Rtf that the box produced right after the last BoxText or BoxRtf assignment.
    ''' The BoxRtf getter compares against it to detect later edits.
    ''' </summary>
    Private _Original_RtfValue As String = ""
    ''' <summary>
    ''' False when the last value assigned was plain text, either through BoxText or through BoxRtf
    ''' with a value lacking the RTF header.
    ''' </summary>
    Private _Original_IsRtf As Boolean = True

    Private _ToolTip As New ToolTip()
    Private _BindData As System.Windows.Forms.Binding = Nothing

    ''' <summary>
    ''' Recomputed by f_Init_ScaleFactor on every paint and in SetNewWidth. A value of 1.0 means no
    ''' scaling.
    ''' </summary>
    Private _XScaleFactor As Single = 1.0F
    Private _YScaleFactor As Single = 1.0F
    Private Const COULEUR_SEUIL_LUMINOSITE As Single = 0.4

    'event ButtonClick
    Public Event ButtonClick As System.EventHandler


#End Region

    ''' <summary>
    ''' Get/Set the border style.
    ''' </summary>
    <Category("Box"), DefaultValue(BorderStyle.Fixed3D), _
    Description("Style de la bordure de la 'boite' du controle.")> _
    Public Property BoxBorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return Me.VsRichTextBox1.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            Me.VsRichTextBox1.BorderStyle = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the position of the box.
    ''' </summary>
    <Category("Box"), DefaultValue(-1), _
    Description("Position gauche de la partie 'boite' du controle. Obligatoire si Dock=Fill")> _
    Public Property BoxLeft() As Integer
        Get
            Return _BoxLeft
        End Get
        Set(ByVal Value As Integer)
            _BoxLeft = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the Width of the box.
    ''' </summary>
    <Category("Box"), DefaultValue(100), _
    Description("Largeur de la partie 'boite' du controle. N'est pas pris en compte si Dock=Fill")> _
    Public Property BoxWidth() As Integer
        Get
            Return _BoxWidth
        End Get
        Set(ByVal Value As Integer)
            _BoxWidth = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the background colour of the value box.
    ''' </summary>
    <Category("Couleurs"), Description("Indique la couleur d'arrière-plan de la boite de saisie (la couleur du texte bascule blanc/noir."), DefaultValue(GetType(Color), "White")> _
    Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal value As Color)
            ' The equality test avoids rebuilding the palettes when the colour is unchanged. While
            ' read-only only the field is stored, and the ReadOnly setter applies it when the
            ' control becomes editable again.
            If value <> _BoxBackColor Then
                _BoxBackColor = value
                If Not _ReadOnly Then Me.VsRichTextBox1.BackColor = value
                f_Initialiser_ColorPicker()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the Ro background colour of the value box.
    ''' </summary>
    <Category("Couleurs"), Description("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule."), DefaultValue(GetType(Color), "LemonChiffon")> _
    Public Property BoxRoBackColor() As Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal value As Color)
            ' Applied at once only while read-only. Otherwise it is kept until ReadOnly becomes
            ' True.
            _BoxRoBackColor = value
            If _ReadOnly Then Me.VsRichTextBox1.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the forecolor of the value box.
    ''' </summary>
    <Category("Couleurs"), Description("Indique la couleur du texte de la valeur dans la boite de saisie."), DefaultValue(GetType(Color), "WindowText")> _
    Public Property BoxForeColor() As Color
        Get
            Return _BoxForeColor
        End Get
        Set(ByVal value As Color)
            If value <> _BoxForeColor Then
                _BoxForeColor = value
                ' Unlike BoxBackColor, this is applied to the editor whatever the read-only state.
                Me.VsRichTextBox1.ForeColor = value
                f_Initialiser_ColorPicker()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the color of the line below the label.
    ''' </summary>
    <Category("Couleurs"), Description("Indique la couleur de la ligne sous le libellé."), DefaultValue(GetType(Color), "Window")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal value As Color)
            ' No Invalidate here, so the new line colour appears at the next repaint.
            _LineColor = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the value into the value box (as Text, not Rtf).
    ''' </summary>
    <Category("Box"), Description("Obtient ou définit une valeur en Text."), DefaultValue("")> _
    Public Property BoxText() As String
        Get
            Return VsRichTextBox1.Text
        End Get
        Set(ByVal Value As String)
            ' Setting Text and then taking a snapshot of Rtf records how the box encodes this
            ' plain text. Clearing the flag lets BoxRtf return the plain Text for as long as the
            ' content still matches that snapshot.
            VsRichTextBox1.Text = Value
            _Original_RtfValue = VsRichTextBox1.Rtf
            _Original_IsRtf = False
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the value into the value box (as Rtf).
    ''' </summary>
    <Category("Box"), DefaultValue(""), Bindable(True), _
    Description("Obtient une valeur en Rtf ou définit une valeur en Text OU en Rtf.")> _
    Public Property BoxRtf() As String
        Get
            ' An empty box always yields an empty string, so a bound source receives "" rather
            ' than an empty RTF document.
            If VsRichTextBox1.Text = String.Empty Then Return String.Empty
            ' There are three cases: RTF mode returns Rtf; plain mode with no edits returns Text;
            ' plain mode after edits falls through to the reload. For example, BoxText = "abc"
            ' followed by the user bolding a word makes Rtf differ from the snapshot, so the else
            ' branch runs.
            If _Original_IsRtf Then
                Return VsRichTextBox1.Rtf
            Else
                If _Original_RtfValue = VsRichTextBox1.Rtf Then
                    Return VsRichTextBox1.Text
                Else
                    ' The current Rtf is reloaded into a cleared box and the Rtf that results is
                    ' returned. The snapshot and flag are not updated, so every read after an edit
                    ' repeats this reload.
                    Dim _tmp As String = VsRichTextBox1.Rtf
                    VsRichTextBox1.Text = String.Empty
                    VsRichTextBox1.Rtf = _tmp
                    Return VsRichTextBox1.Rtf
                End If
            End If

        End Get
        Set(ByVal Value As String)
            ' Value may be RTF or plain text. Because the snapshot is taken after the assignment,
            ' it reflects what the box actually holds.
            VsRichTextBox1.Rtf = Value
            _Original_RtfValue = VsRichTextBox1.Rtf
            ' The "{\rtf" prefix decides the mode. For example, "Hello" gives False, so BoxRtf
            ' returns "Hello" as Text while it is unchanged. An empty or null value counts as RTF
            ' mode.
            If Not Value Is Nothing AndAlso Not IsDBNull(Value) AndAlso Not String.IsNullOrEmpty(Value) Then
                _Original_IsRtf = Value.StartsWith("{\rtf")
            Else
                _Original_IsRtf = True
            End If

        End Set
    End Property

    ''' <summary>
    ''' Get/Set the ReadOnly property.
    ''' </summary>
    <Category("Box"), DefaultValue(False), _
    Description("indique si la valeur est en lecture seule.")> _
    Public Overloads Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' The editor's ReadOnly flag and the KeyPress handler both block input. Turning off
            ' the Selectable style stops the user control itself from being selected while
            ' read-only.
            _ReadOnly = Value
            VsRichTextBox1.ReadOnly = Value
            MyBase.SetStyle(ControlStyles.Selectable, Not Value)
            If Value Then
                VsRichTextBox1.BackColor = _BoxRoBackColor
                ' Every toolbar item is disabled, including buttons added with AddButton because
                ' they live in ts_NotePad.Items. The placeholder label and btn_Copy are then
                ' re-enabled so that copying still works.
                For Each oItem As ToolStripItem In ts_NotePad.Items
                    oItem.Enabled = False
                Next
                lbl_ToolBar.Enabled = True
                btn_Copy.Enabled = True
            Else
                ' Restores the editable background and re-enables every toolbar item.
                VsRichTextBox1.BackColor = _BoxBackColor
                For Each oItem As ToolStripItem In ts_NotePad.Items
                    oItem.Enabled = True
                Next
            End If
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), Description("Active ou non la mise à l'échelle automatique par rapport aux propriétés d'affichage de l'ordinateur.") _
    , DefaultValue(False)> _
    Public Property Autoscaling() As Boolean
        Get
            Return _AutoScaling
        End Get
        Set(ByVal Value As Boolean)
            _AutoScaling = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the Text of the label.
    ''' </summary>
    <Category("Libellé"), Description("Texte du libellé devant la boite de saisie de la valeur."), _
    Localizable(True), DefaultValue("")> _
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            _LabelText = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the font of the label.
    ''' </summary>
    <Category("Libellé"), Description("Fonte du libellé."), DefaultValue("")> _
    Public Property LabelFont() As Font
        Get
            Return _LabelFont
        End Get
        Set(ByVal Value As Font)
            _LabelFont = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Get/Set whether the label is underlined.
    ''' </summary>
    <Category("Libellé"), Description("Indique si le libellé doit être souligné."), DefaultValue(True)> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal Value As Boolean)
            _LabelUnderline = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the Horizontal alignment of the label.
    ''' </summary>
    <Category("Libellé"), Description("Alignement horizontal du libellé."), _
    [DefaultValue](GetType(StringAlignment), "Near")> _
    Public Property LabelAlignment() As System.Drawing.StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal Value As System.Drawing.StringAlignment)
            _LabelAlignment = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the Text of the toolbar label.
    ''' </summary>
    <Category("Barre d'outils"), Description("Texte du libellé dans la barre d'outils."), _
    Localizable(True), DefaultValue("")> _
    Public Property ToolBarText() As String
        Get
            Return lbl_ToolBar.Text
        End Get
        Set(ByVal Value As String)
            lbl_ToolBar.Text = Value
        End Set
    End Property

    <Category("Barre d'outils"), Description("Indique que la barre d'outils est toujours visible."), DefaultValue(False)> _
    Public Property ShowAlwaysToolBar() As Boolean
        Get
            Return _ShowAlwaysToolBar
        End Get
        Set(ByVal p_Value As Boolean)
            ' Turning this off while the editor has focus leaves the toolbar visible. The
            ' LostFocus handler hides it later.
            _ShowAlwaysToolBar = p_Value
            If p_Value Then
                ts_NotePad.Visible = True
                lbl_ToolBar.Visible = False
            Else
                If Not VsRichTextBox1.Focused Then
                    ts_NotePad.Visible = False
                    lbl_ToolBar.Visible = True
                End If
            End If
        End Set
    End Property
#End Region

#Region "Public methods"

    ''' <summary>
    ''' p_Width is in unscaled units. For example, a parent form in Font mode with auto-scale
    ''' dimensions 7x15 gives an X factor of 7/6, so 300 becomes 350.
    ''' </summary>
    Public Sub SetNewWidth(ByVal p_Width As Integer)
        f_Init_ScaleFactor()
        Me.Width = CInt(p_Width * Me._XScaleFactor)
    End Sub

    ''' <summary>
    ''' Member names match the Name of the toolbar items, and SetToolTip looks items up by that
    ''' name. Only the names are used, not the numeric values.
    ''' </summary>
    Public Enum eVSNotePadControl
        cbo_Style = 1
        btn_Bold
        btn_Italic
        btn_Underline
        btn_BackColor
        btn_ForeColor
        btn_Bullet
        btn_Delete
        btn_Paste
        btn_Copy
        btn_Cut
        btn_InsertLink
    End Enum

    ''' <summary>
    ''' Looks only in the top-level ts_NotePad.Items. A name that is not found is ignored without
    ''' error.
    ''' </summary>
    Public Sub SetToolTip(ByVal p_Control As eVSNotePadControl, ByVal p_tooltiptext As String)
        Dim l_ControlName = System.Enum.GetName(GetType(eVSNotePadControl), p_Control)
        If ts_NotePad.Items.ContainsKey(l_ControlName) Then
            Dim oItemControl As ToolStripItem = ts_NotePad.Items.Item(l_ControlName)
            oItemControl.ToolTipText = p_tooltiptext
        End If
    End Sub

    ''' <summary>
    ''' Replaces the captions of the three font-style buttons.
    ''' </summary>
    Public Sub SetFontText(ByVal p_Bold As String, ByVal p_Italic As String, ByVal p_Underlined As String)
        btn_Bold.Text = p_Bold
        btn_Italic.Text = p_Italic
        btn_Underline.Text = p_Underlined
    End Sub

    ''' <summary>
    ''' Requires cbo_Style to have at least three drop-down items. The two title entries are
    ''' numbered; for example, p_Titre "Heading" gives "Heading 1" and "Heading 2".
    ''' </summary>
    Public Sub SetStyleText(ByVal p_Bar As String, ByVal p_Normal As String, ByVal p_Titre As String)
        cbo_Style.Text = p_Bar
        cbo_Style.DropDownItems(0).Text = p_Normal
        cbo_Style.DropDownItems(1).Text = p_Titre & " 1"
        cbo_Style.DropDownItems(2).Text = p_Titre & " 2"
    End Sub

    ''' <summary>
    ''' Insert texte into the value box at the cursor location or within the highlighted text.
    ''' </summary>
    ''' <param name="p_Texte">Text to insert</param>
    Public Sub InsertText(ByVal p_Texte As String)
        ' Ignored while read-only, so text inserted from code obeys the same lock as typing.
        If Not _ReadOnly Then
            VsRichTextBox1.InsertText(p_Texte)
        End If
    End Sub
    ''' <summary>
    ''' Add texte to the end of the text in the value box, with or without a line ending.
    ''' </summary>
    ''' <param name="p_NewLine">True - add a newline after the added value.</param>
    Public Sub AppendText(ByVal p_Texte As String, ByVal p_NewLine As Boolean)
        ' Also ignored while read-only. Both arguments are passed straight to the editor's
        ' AppendText.
        If Not _ReadOnly Then
            VsRichTextBox1.AppendText(p_Texte, p_NewLine)
        End If
    End Sub

    ''' <summary>
    ''' Binds BoxRtf, the property marked Bindable, to DataMember of DataSource. The Format handler
    ''' turns DBNull into "", so the BoxRtf setter takes its empty-value path and sets RTF mode.
    ''' </summary>
    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        ' Create a new Binding object.
        _BindData = New Binding("BoxRtf", DataSource, DataMember)

        ' Add the binding to the Bindings collection on the 
        ' control.
        Me.DataBindings.Add(_BindData)

        ' Add handlers to the Format and Parse events.
        AddHandler _BindData.Format, AddressOf Me.OnBindingFormat_Rtf
        AddHandler _BindData.Parse, AddressOf Me.OnBindingParse_Rtf
    End Sub

    ''' <summary>
    ''' New buttons are inserted at index 0 and aligned to the right. Tag "+" marks them as added,
    ''' and magenta pixels in the image are drawn transparent. Their Click is routed to
    ''' btn_Added_Click, which raises ButtonClick with the button as sender, so handlers can tell
    ''' buttons apart by Name.
    ''' </summary>
    Public Sub AddButton(ByVal p_Name As String, ByVal p_Image As Image, ByVal p_tooltiptext As String)
        Dim oAjoutBouton As New ToolStripButton With {.Image = p_Image, .Name = p_Name, .ToolTipText = p_tooltiptext}
        With oAjoutBouton
            .Alignment = ToolStripItemAlignment.Right
            .DisplayStyle = ToolStripItemDisplayStyle.Image
            .ImageTransparentColor = System.Drawing.Color.Magenta
            .Size = New System.Drawing.Size(23, 22)
            .Tag = "+"
        End With
        AddHandler oAjoutBouton.Click, AddressOf Me.btn_Added_Click
        ts_NotePad.Items.Insert(0, oAjoutBouton)
        _cptAddedButtons += 1
    End Sub
#End Region

#Region "Private methods"

#Region "Draw/Placement"

    ''' <summary>
    ''' Font mode scales against a 6x13 baseline and Dpi mode against 96 dpi. For example, Dpi mode
    ''' at 144 gives 1.5 on both axes. With no parent form, empty dimensions, another mode, or
    ''' autoscaling off, both factors are 1.
    ''' </summary>
    Private Sub f_Init_ScaleFactor()
        If Not _AutoScaling Then
            _XScaleFactor = 1.0F
            _YScaleFactor = 1.0F
        Else
            If Me.ParentForm Is Nothing OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
                _XScaleFactor = 1.0F
                _YScaleFactor = 1.0F
            ElseIf Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Font Then
                _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 6.0F
                _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 13.0F
            ElseIf Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi Then
                _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 96.0F
                _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 96.0F
            Else
                _XScaleFactor = 1.0F
                _YScaleFactor = 1.0F
            End If
        End If
    End Sub

    ''' <summary>
    ''' The box always spans the full height. When not docked with an explicit left, the width is
    ''' clipped to the remaining space: BoxLeft 80, BoxWidth 100 and control width 150 give Left 80
    ''' and Width min(100, 70) = 70. Without an explicit left it is right-aligned: width 150 gives
    ''' Left 50 and Width 100.
    ''' </summary>
    Private Sub f_Position_Composants()
        Dim l_Left, l_Width As Integer
        l_Left = CInt(_BoxLeft * _XScaleFactor)
        l_Width = CInt(_BoxWidth * _XScaleFactor)

        With pan_Box
            .Top = 0
            .Height = Me.Height
            ' When docked to Fill, BoxWidth is ignored and the box stretches from its left edge to
            ' the control's right edge.
            If Me.Dock = DockStyle.Fill Then
                If _BoxLeft > -1 Then
                    .Left = l_Left
                Else
                    .Left = 0
                End If
                .Width = Me.Width - l_Left
            Else
                If _BoxLeft > -1 Then
                    .Left = l_Left
                Else
                    .Left = Me.Width - l_Width
                End If
                .Width = Math.Min(l_Width, Me.Width - l_Left)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The caption fills the area to the left of pan_Box, starting 3 px below the editor's top, and
    ''' the underline is drawn 16 px below that. A disabled control draws in GrayText.
    ''' </summary>
    Private Sub f_Draw_Label(ByVal g As System.Drawing.Graphics)
        Dim r As New Drawing.Rectangle
        Dim brushText As Drawing.SolidBrush

        If Me.Enabled Then
            brushText = New Drawing.SolidBrush(Me.ForeColor)
        Else
            brushText = New Drawing.SolidBrush(SystemColors.GrayText)
        End If

        'Position of the label.
        r.X = 0
        r.Y = VsRichTextBox1.Top + 3
        r.Width = pan_Box.Left
        r.Height = Me.Height

        'Draw the Label Text
        _LabelFormat.Alignment = _LabelAlignment
        ' Overrides the Center line alignment set in InitializeProperties, so the caption is
        ' top-aligned within its rectangle.
        _LabelFormat.LineAlignment = StringAlignment.Near
        g.DrawString(_LabelText, _LabelFont, brushText, r, _LabelFormat)

        'Draw underline.
        If _LabelUnderline Then
            Dim p1 As New Point(0, r.Y + 16), p2 As New Point(r.Width, p1.Y), _
                pen As New Pen(_LineColor)
            g.DrawLine(pen, p1, p2)
        End If
    End Sub

    ''' <summary>
    ''' If every bit of p_FontStyle is already set, Xor clears them; otherwise Or adds them. For
    ''' example, a selection that is Bold|Italic becomes Italic when Bold is pressed, and Italic
    ''' becomes Bold|Italic. The font name and size are kept.
    ''' </summary>
    Private Sub f_Modifier_FontStyle(ByVal p_FontStyle As FontStyle)
        If (VsRichTextBox1.SelectionFont.Style And p_FontStyle) = p_FontStyle Then
            VsRichTextBox1.SelectionFont = New Font(VsRichTextBox1.SelectionFont.Name, VsRichTextBox1.SelectionFont.Size, VsRichTextBox1.SelectionFont.Style Xor p_FontStyle)
        Else
            VsRichTextBox1.SelectionFont = New Font(VsRichTextBox1.SelectionFont.Name, VsRichTextBox1.SelectionFont.Size, VsRichTextBox1.SelectionFont.Style Or p_FontStyle)
        End If
    End Sub

    Private Sub f_Inserer_Lien()
        Dim oDlg As New OpenFileDialog, p_Files As String = ""

        With oDlg
            .InitialDirectory = IO.Directory.GetCurrentDirectory
            .Filter = "All files (*.*)|*.*"
            .FilterIndex = 1
            .RestoreDirectory = False
            .Multiselect = True
            .Title = btn_InsertLink.ToolTipText

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                If .FileNames.Length > 0 Then
                    For index As Integer = 0 To .FileNames.GetUpperBound(0)
                        If index = 0 Then
                            p_Files = "<file://" & .FileNames(index) & ">"
                        Else
                            p_Files += vbCrLf & "<file://" & .FileNames(index) & ">"
                        End If
                    Next

                    VsRichTextBox1.InsertText(p_Files)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Cuts only when the control is editable and there is a selection.
    ''' </summary>
    Private Sub btn_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cut.Click
        If Not _ReadOnly Then
            If VsRichTextBox1.SelectedText.Length > 0 Then VsRichTextBox1.Cut()
        End If
    End Sub
    ''' <summary>
    ''' No read-only check here, which matches the ReadOnly setter keeping btn_Copy enabled.
    ''' </summary>
    Private Sub btn_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Copy.Click
        If VsRichTextBox1.SelectedText.Length > 0 Then VsRichTextBox1.Copy()
    End Sub

    Private Sub btn_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Paste.Click
        If Not _ReadOnly Then VsRichTextBox1.Paste()
    End Sub

    ''' <summary>
    ''' Deletes by replacing the selection with an empty string, so the clipboard is not touched.
    ''' </summary>
    Private Sub btn_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Delete.Click
        If Not _ReadOnly Then
            If VsRichTextBox1.SelectedText.Length > 0 Then VsRichTextBox1.SelectedText = ""
        End If
    End Sub

    Private Sub btn_Bold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Bold.Click
        f_Modifier_FontStyle(FontStyle.Bold)
    End Sub

    Private Sub btn_Italic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Italic.Click
        f_Modifier_FontStyle(FontStyle.Italic)
    End Sub

    Private Sub btn_Underline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Underline.Click
        f_Modifier_FontStyle(FontStyle.Underline)
    End Sub

    ''' <summary>
    ''' Toggles bullet formatting on the selected paragraphs.
    ''' </summary>
    Private Sub btn_Bullet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Bullet.Click
        VsRichTextBox1.SelectionBullet = Not VsRichTextBox1.SelectionBullet
    End Sub
    ''' <summary>
    ''' Each style menu item carries its own preset Font, and choosing one applies that font to the
    ''' selection.
    ''' </summary>
    Private Sub item_StyleX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles item_Style0.Click, item_Style1.Click, item_Style2.Click
        VsRichTextBox1.SelectionFont = CType(sender, ToolStripMenuItem).Font
    End Sub

    ''' <summary>
    ''' ColorClick supplies the chosen swatch colour, which is applied as the selection's highlight.
    ''' </summary>
    Private Sub btn_backColor_Click(ByVal sender As System.Object, ByVal color As Color) Handles btn_BackColor.ColorClick
        VsRichTextBox1.SelectionBackColor = color
    End Sub
    Private Sub btn_ForeColor_Click(ByVal sender As System.Object, ByVal Color As Color) Handles btn_ForeColor.ColorClick
        VsRichTextBox1.SelectionColor = Color
    End Sub
    Private Sub btn_InsertLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_InsertLink.Click
        If Not _ReadOnly Then f_Inserer_Lien()
    End Sub

    ''' <summary>
    ''' Shared handler for every button added through AddButton. It relays the click as ButtonClick.
    ''' </summary>
    Private Sub btn_Added_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent ButtonClick(sender, e)
    End Sub

    ''' <summary>
    ''' Bound values that are DBNull become "" before they reach the BoxRtf setter.
    ''' </summary>
    Private Sub OnBindingFormat_Rtf(ByVal sender As Object, _
        ByVal cevent As ConvertEventArgs)

        ' Check for the conversion from a DBNull to a String type
        If IsDBNull(cevent.Value) Then
            ' Convert the DBNull to a String by supplying an empty string.
            cevent.Value = String.Empty
        End If
    End Sub

    Private Sub OnBindingParse_Rtf(ByVal sender As Object, _
        ByVal cevent As ConvertEventArgs)

    End Sub


#End Region

#End Region

#Region "Standard events"
    ''' <summary>
    ''' The order matters. The scale factors must exist before positioning, and the caption width is
    ''' read from pan_Box.Left, which f_Position_Composants has just set.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        f_Init_ScaleFactor()
        f_Position_Composants()
        f_Draw_Label(pe.Graphics)
    End Sub

    ''' <summary>
    ''' Resizing only invalidates, and the actual layout happens in OnPaint.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        Me.Invalidate()
    End Sub

#End Region

#Region "Toolbar"

    ''' <summary>
    ''' Refresh forces the toolbar to repaint at once when it is shown.
    ''' </summary>
    Private Sub VsRichTextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles VsRichTextBox1.GotFocus
        lbl_ToolBar.Visible = False
        ts_NotePad.Visible = True
        ts_NotePad.Refresh()
    End Sub

    ''' <summary>
    ''' The toolbar is hidden again only when ShowAlwaysToolBar is off.
    ''' </summary>
    Private Sub VsRichTextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles VsRichTextBox1.LostFocus
        If Not _ShowAlwaysToolBar Then
            ts_NotePad.Visible = False
            lbl_ToolBar.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Marks every key press as handled while read-only, on top of the editor's own ReadOnly flag.
    ''' </summary>
    Protected Overridable Sub VsRichTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles VsRichTextBox1.KeyPress
        If _ReadOnly Then e.Handled = True
    End Sub
#End Region

End Class
