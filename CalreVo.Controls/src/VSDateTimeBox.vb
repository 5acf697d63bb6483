' Composite date/time input control: a labelled date text box (TextBox1) and time text box
' (TextBox2), plus painted calendar and clock buttons, whose visible parts depend on BoxDataType.
' f_Valider_Saisie parses the typed text into the single stored value _BoxDate, and
' f_Afficher_Date writes _BoxDate back into both boxes, so every edit round-trips through that
' field. INTERNAL_NULLDATE marks an empty value. OnPaint recomputes the layout of boxes and
' buttons on each repaint, and the mouse handlers hit-test against the button rectangles it left
' behind. The clock button opens a menu of times built from Plages at Creneau-minute steps,
' optionally labelled with the gap from a reference VSDateTimeBox.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Resources
Imports System.Text.RegularExpressions

''' <summary>
''' Shadows the inherited Text, BorderStyle, TextAlign, ReadOnly and the key and validation events,
''' so that hosts see the inner text boxes' state and events as the control's own.
''' </summary>
Public Class VSDateTimeBox

#Region "Declarations"
    ''' <summary>
    ''' Used only by f_DrawButtons, to paint the pushed highlight and the greyed image of a button.
    ''' </summary>
    Private _ColorMan As VSColorManager
    ''' <summary>
    ''' Captured once in InitializeProperties from the current culture; the date separator check,
    ''' the keypress filter and date parsing all read this instance.
    ''' </summary>
    Private _DateTimeInfo As System.Globalization.DateTimeFormatInfo
    ''' <summary>
    ''' The one stored value. When its date part equals INTERNAL_NULLDATE the control is treated as
    ''' empty; in Time mode the time of day is kept on that null date (see BoxTime).
    ''' </summary>
    Private _BoxDate As DateTime
    Private _BoxDataType As eDateTimeBoxDataType
    ''' <summary>
    ''' Set by f_Init_BoxFormat: "d" (culture short date) for TextBox1, "HH:mm" (24-hour) for
    ''' TextBox2, and "g" only in the min/max message of a DateTime box.
    ''' </summary>
    Private _BoxDateFormat As String
    Private _BoxTimeFormat As String
    Private _BoxDateTimeFormat As String
    ''' <summary>
    ''' Built in f_Init_BoxFormat and matched by f_Valider_Saisie_Heure against the time text.
    ''' </summary>
    Private _BoxTimeRegex As Regex
    ''' <summary>
    ''' -1 means the boxes are right-aligned against the control's right edge; any value above -1 is
    ''' a fixed left position, in unscaled units, that f_DrawTextBox multiplies by _XScaleFactor.
    ''' </summary>
    Private _BoxLeft As Integer = -1
    ''' <summary>
    ''' Box widths are unscaled design values; f_DrawTextBox and f_DrawButtons multiply them by
    ''' _XScaleFactor.
    ''' </summary>
    Private _DateBoxWidth As Integer = 80
    Private _TimeBoxWidth As Integer = 36

    Private _LabelText As String = ""
    Private _LabelAlignment As System.Drawing.StringAlignment
    Private _LabelFormat As System.Drawing.StringFormat
    Private _LabelUnderline As Boolean = True
    Private _LabelFont As Font
    ''' <summary>
    ''' Normal and read-only colour pairs are stored separately; the ReadOnly setter chooses which
    ''' pair goes onto the text boxes, and each colour setter pushes its value only when it matches
    ''' the current mode.
    ''' </summary>
    Private _BoxBackColor, _BoxForeColor As Color
    Private _BoxRoBackColor, _BoxRoForeColor As Color
    Private _LeftTextForeColor As Color
    Private _LineColor As Color

    '----- Calendrier -----
    Private _oCalendar As VSPickerCalendar
    Private _CalButtonsVisible As Boolean = False
    ''' <summary>
    ''' True only while f_Ouvrir_calendrier is showing the modal picker.
    ''' </summary>
    Private _CalendarOpened As Boolean = False
    Private _CalBackColor, _CalForeColor As Color
    Private _CalTitleBackColor, _CalTitleForeColor, _CalTrailingForeColor As Color
    Private _CalShowWeekNumbers As Boolean

    '----- Boutons -----
    Private _ImageLoaded As Boolean = False
    Private _DateBtnImage As Image
    ''' <summary>
    ''' Width, height and Y come from f_SetButtonsBounds and X from f_DrawButtons, so mouse
    ''' hit-testing uses the rectangle from the most recent paint.
    ''' </summary>
    Private _DateBtnBounds As Rectangle
    ''' <summary>
    ''' Set by OnMouseDown over the button and consumed by OnMouseUp, which then opens the picker;
    ''' while set, f_DrawButtons paints the pushed highlight.
    ''' </summary>
    Private _DateBtnClic As Boolean = False

    Private _TimeBtnImage As Image
    Private _TimeBtnBounds As Rectangle
    Private _TimeBtnClic As Boolean = False
    Private _TimeBtnVisible As Boolean = True

    '----- Nom du jour -----
    Private _DayNameVisible As Boolean = False
    ''' <summary>
    ''' Abbreviated day name, filled by f_Afficher_Date only when DayNameVisible is on and a date is
    ''' present; empty text makes f_DrawDayNameText draw nothing.
    ''' </summary>
    Private _DayNameText As String = ""

    ''' <summary>
    ''' Set only in InitializeProperties and exposed read-only; BoxDate clamps to these bounds and
    ''' f_Valider_Saisie rejects typed dates outside them.
    ''' </summary>
    Private _MinDate As Date
    Private _MaxDate As Date

    '----- Gestion des plages horaires -----
    Private _Plages As New List(Of VSTimeSlot)
    ''' <summary>
    ''' Step in minutes between menu entries; also added to the reference time in
    ''' ctlReferenceValidated.
    ''' </summary>
    Private _Creneau As Int16 = 30
    ''' <summary>
    ''' Menu bookkeeping, rebuilt on each opening by MenuContextuel_Heure_Construire: first and last
    ''' items bound the mouse-wheel scrolling, the current item is the last one not after the typed
    ''' time, the green item equals the typed time exactly, and the counter holds how many entries
    ''' follow the current one.
    ''' </summary>
    Private _First_cms_Item As ToolStripMenuItem
    Private _Last_cms_Item As ToolStripMenuItem
    Private _Current_cms_Item As ToolStripItem
    Private _Green_cms_Item As ToolStripItem = Nothing
    Private _Flag_cms_ouvert As Boolean = False
    Private _Nb_Items_After_Current As Integer = 0

    ''' <summary>
    ''' Ratio of the parent form's current auto-scale dimensions to the design base, recomputed on
    ''' each paint by f_Init_ScaleFactor; 1.0 when there is no form or no scaling.
    ''' </summary>
    Private _XScaleFactor As Single = 1.0F
    Private _YScaleFactor As Single = 1.0F

    '----- Gestion de l'affichage de l'écart avec une dateTimeBox de référence (pour le remplissage des plages) -----
    Private _blnAfficheEcart As Boolean
    ''' <summary>
    ''' Reference time in minutes since midnight; each menu entry's gap is its own minutes minus
    ''' this value.
    ''' </summary>
    Private _intHeureBaseEcart As Integer
    ''' <summary>
    ''' Set through Controle_Reference, which also subscribes to its Validated event.
    ''' </summary>
    Private _ctlDateTimeReference As VSDateTimeBox

    '----- Gestion des textes via le fichier .Resx -----
    Private Shared _Txt_Minute_Singulier As String = ""
    Private Shared _Txt_Minute_Pluriel As String = ""
    Private Shared _Txt_Heure_Singulier As String = ""
    Private Shared _Txt_Heure_Pluriel As String = ""
    Private Shared _Msg_IncorrectValue As String = ""
    Private Shared _Msg_IncorrectTime As String = ""
    Private Shared _Msg_MinMax As String = ""

    ''' <summary>
    ''' Sentinel for "no value": DateTimes cannot be null, so this date stands for empty in display,
    ''' validation and data binding.
    ''' </summary>
    Private Const INTERNAL_NULLDATE As Date = #1/1/1900#

#Region "Events"
    Public Event LeftButtonClick As EventHandler
    ''' <summary>
    ''' Re-raised from the inner text boxes, mostly with Me as sender, so that handlers attach to
    ''' the control instead of its children.
    ''' </summary>
    Public Shadows Event KeyPress As KeyPressEventHandler
    Public Shadows Event KeyDown As KeyEventHandler
    Public Shadows Event KeyUp As KeyEventHandler
    ''' <summary>
    ''' Raised from the text box handlers with the inner text box as sender, and only when focus
    ''' leaves the whole control.
    ''' </summary>
    Public Shadows Event Validating As CancelEventHandler
    ''' <summary>
    ''' Raised after Validating with the parsed value (a Date, or INTERNAL_NULLDATE for empty);
    ''' setting Cancel keeps focus in the control.
    ''' </summary>
    Public Event ValidatingValue As VSCancelEventHandler
    Public Shadows Event Validated As System.EventHandler
    ''' <summary>
    ''' Raised only by f_Changer_Date, when user input, the menu or the calendar changes the value;
    ''' the BoxDate and BoxTime setters do not raise it.
    ''' </summary>
    Public Event DateChanged As System.EventHandler
#End Region

#End Region

#Region "Constructeur"
    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent, because InitializeProperties reaches TextBox1 and
        ' TextBox2 through the BoxDataType setter.
        InitializeProperties()
    End Sub

    Private Sub InitializeProperties()
        ' With double buffering, resizes repaint without flicker and OnPaint re-runs the full
        ' layout.
        Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        _ColorMan = New VSColorManager
        _DateTimeInfo = CultureInfo.CurrentCulture.DateTimeFormat
        _LabelFont = Me.Font
        _LabelFormat = New StringFormat
        _LabelFormat.Trimming = StringTrimming.EllipsisCharacter
        _LabelFormat.FormatFlags = StringFormatFlags.NoWrap
        _LineColor = SystemColors.Window
        _BoxBackColor = SystemColors.Window
        _BoxForeColor = SystemColors.WindowText
        _BoxRoBackColor = Color.LemonChiffon
        _BoxRoForeColor = Color.Black
        _CalBackColor = Color.LemonChiffon
        _CalForeColor = Color.Black
        _CalTitleBackColor = Color.Gold
        _CalTitleForeColor = Color.Black
        _CalTrailingForeColor = Color.PaleGoldenrod
        _LeftTextForeColor = Color.RoyalBlue
        _MinDate = INTERNAL_NULLDATE
        _MaxDate = #12/31/2999#
        _BoxDate = INTERNAL_NULLDATE
        ' Assigned last through the property, not the field: the setter builds the formats and
        ' regex and fills the boxes, which needs _BoxDate to be set already.
        BoxDataType = eDateTimeBoxDataType.Date
    End Sub
#End Region

#Region "Proprietes de la BOX"
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Text() As String
        Get
            ' Only the date box's text. In Time mode, or when empty, TextBox1 holds "" so this
            ' returns "".
            Return TextBox1.Text
        End Get
    End Property

    <Browsable(False), DefaultValue(GetType(Date), "#01/01/1900#")> _
    Public Property BoxDate() As DateTime
        Get
            Return _BoxDate
        End Get
        Set(ByVal value As DateTime)
            'controle min/max

            If value <> INTERNAL_NULLDATE Then
                If value < _MinDate Then
                    value = _MinDate
                ElseIf value > _MaxDate Then
                    value = _MaxDate
                End If
            End If
            _BoxDate = value
            f_Afficher_Date()
        End Set
    End Property

    <Browsable(False), DefaultValue(GetType(Date), "#01/01/1900#")> _
    <Description("Valeur en heures uniquement (A utiliser avec BoxDataType=Time).")> _
    Public Property BoxTime() As DateTime
        Get
            ' Returns only the time of day, on DateTime.MinValue; for a stored value at 14:30 the
            ' result is 14:30 on the first day of year 1.
            Return DateTime.MinValue.AddMinutes(_BoxDate.TimeOfDay.TotalMinutes)
        End Get
        Set(ByVal value As DateTime)
            ' Keeps only the time of day and puts it on the null date, which discards any date
            ' part and bypasses min/max clamping; f_Afficher_Date then clears TextBox1 but shows
            ' the time in Time mode.
            Me._BoxDate = INTERNAL_NULLDATE.AddMinutes(value.TimeOfDay.TotalMinutes)
            f_Afficher_Date()
        End Set
    End Property

    <Category("Box"), DefaultValue(GetType(eDateTimeBoxDataType), "Date")> _
    <Description("Type de données de la valeur contenue dans ce controle.")> _
    Public Property BoxDataType() As eDateTimeBoxDataType
        Get
            Return Me._BoxDataType
        End Get
        Set(ByVal value As eDateTimeBoxDataType)
            ' Formats are rebuilt and the text redisplayed before _ImageLoaded is cleared, so the
            ' next OnPaint loads the icons that match the new type.
            Me._BoxDataType = value
            f_Init_BoxFormat()
            f_Afficher_Date()
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <Description("Valeur minimale autorisée en saisie."), DefaultValue(GetType(Date), "#01/01/1900#")> _
    <Category("Box")> Public ReadOnly Property MinDate() As Date
        Get
            Return _MinDate
        End Get
    End Property
    <DefaultValue(GetType(Date), "#12/31/2999#"), Category("Box")> _
    <Description("Valeur maximale autorisée en saisie.")> _
    Public ReadOnly Property MaxDate() As Date
        Get
            Return _MaxDate
        End Get
    End Property

    <Category("Box"), DefaultValue(GetType(BorderStyle), "FixedSingle")> _
    <Description("Style de la bordure du controle.")> _
    Public Shadows Property BorderStyle() As BorderStyle
        Get
            ' Only TextBox1 is affected; the time box keeps its own border.
            Return TextBox1.BorderStyle
        End Get
        Set(ByVal value As BorderStyle)
            TextBox1.BorderStyle = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), DefaultValue(GetType(HorizontalAlignment), "Left")> _
    <Description("Alignement horizontal de la partie date.")> _
    Public Shadows Property TextAlign() As HorizontalAlignment
        Get
            ' Applies to the date box only.
            Return TextBox1.TextAlign
        End Get
        Set(ByVal Value As HorizontalAlignment)
            TextBox1.TextAlign = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé"), Description("Texte du libellé devant la boite de saisie de la valeur."), Localizable(True), DefaultValue("")> _
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            _LabelText = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé"), Description("Fonte du libellé."), DefaultValue("")> _
    Public Property LabelFont() As Font
        Get
            Return _LabelFont
        End Get
        Set(ByVal value As Font)
            _LabelFont = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé"), DefaultValue(True), Description("Indique si le libellé doit être souligné.")> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal Value As Boolean)
            _LabelUnderline = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), DefaultValue(-1), Description("Position gauche de la partie 'boite' du controle.")> _
    Public Property BoxLeft() As Integer
        Get
            Return _BoxLeft
        End Get
        Set(ByVal value As Integer)
            _BoxLeft = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), DefaultValue(80), Description("Largeur de la partie 'date' du controle."), Localizable(True)> _
    Public Property BoxWidth() As Integer
        Get
            Return _DateBoxWidth
        End Get
        Set(ByVal Value As Integer)
            _DateBoxWidth = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), DefaultValue(36), Description("Largeur de la partie 'heure' du controle."), Localizable(True)> _
    Public Property TimeBoxWidth() As Integer
        Get
            Return _TimeBoxWidth
        End Get
        Set(ByVal Value As Integer)
            _TimeBoxWidth = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé"), DefaultValue(GetType(StringAlignment), "Near"), Description("Alignement horizontal du libellé.")> _
    Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal value As StringAlignment)
            _LabelAlignment = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "Window"), Description("Indique la couleur d'arrière-plan de la boite de saisie.")> _
    Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal Value As Color)
            _BoxBackColor = Value
            ' While read-only, the new colour is only stored and takes effect when ReadOnly is
            ' switched off.
            If Not TextBox1.ReadOnly Then
                TextBox1.BackColor = Value
                TextBox2.BackColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "WindowText"), Description("Indique la couleur du texte de la valeur dans la boite de saisie.")> _
    Public Property BoxForeColor() As Color
        Get
            Return _BoxForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxForeColor = Value
            If Not TextBox1.ReadOnly Then
                TextBox1.ForeColor = Value
                TextBox2.ForeColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "LemonChiffon"), Description("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule.")> _
    Public Property BoxRoBackColor() As Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoBackColor = Value
            ' Mirrors BoxBackColor: applied at once only in read-only mode, otherwise kept for
            ' later.
            If TextBox1.ReadOnly Then
                TextBox1.BackColor = Value
                TextBox2.BackColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "Black"), Description("Indique la couleur du texte de la valeur dans la boite de saisie lorsque le controle est en lecture seule.")> _
    Public Property BoxRoForeColor() As Color
        Get
            Return _BoxRoForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoForeColor = Value
            If TextBox1.ReadOnly Then
                TextBox1.ForeColor = Value
                TextBox2.ForeColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "Window"), Description("Indique la couleur de la ligne sous le libellé.")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As Color)
            ' No Invalidate here; the line under the label picks up the colour on the next paint.
            _LineColor = Value
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "LemonChiffon"), Description("indique la couleur d'arrière-plan du calendrier.")> _
    Public Property CalBackColor() As Color
        Get
            Return _CalBackColor
        End Get
        Set(ByVal Value As Color)
            ' The calendar colours and flags are copied onto a new VSPickerCalendar each time
            ' f_Ouvrir_calendrier runs, so changes affect the next opening.
            _CalBackColor = Value
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "Black"), Description("Indique la couleur du texte dans le calendrier.")> _
    Public Property CalForeColor() As Color
        Get
            Return _CalForeColor
        End Get
        Set(ByVal Value As Color)
            _CalForeColor = Value
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "Gold"), Description("Indique la couleur d'arrière-plan du titre du calendrier.")> _
    Public Property CalTitleBackColor() As Color
        Get
            Return _CalTitleBackColor
        End Get
        Set(ByVal Value As Color)
            _CalTitleBackColor = Value
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "Black"), Description("Indique la couleur du texte du titre dans le calendrier.")> _
    Public Property CalTitleForeColor() As Color
        Get
            Return _CalTitleForeColor
        End Get
        Set(ByVal Value As Color)
            _CalTitleForeColor = Value
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "Palegoldenrod"), Description("Indique la couleur des jours en dehors du mois affiché dans le calendrier.")> _
    Public Property CalTrailingForeColor() As Color
        Get
            Return _CalTrailingForeColor
        End Get
        Set(ByVal Value As Color)
            _CalTrailingForeColor = Value
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "RoyalBlue"), Description("Indique la couleur du texte affiché à gauche de la zone de saisie.")> _
    Public Property LeftTextForeColor() As Color
        Get
            Return _LeftTextForeColor
        End Get
        Set(ByVal Value As Color)
            _LeftTextForeColor = Value
        End Set
    End Property

    <Category("Box"), DefaultValue(False), Description("indique si la valeur est en lecture seule.")> _
    Public Shadows Property [ReadOnly]() As Boolean
        Get
            Return TextBox1.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            TextBox1.ReadOnly = Value
            TextBox2.ReadOnly = Value
            ' A read-only control is removed from selectable focus; the GotFocus handlers also
            ' push focus onward if a read-only box is reached.
            Me.SetStyle(ControlStyles.Selectable, Not Value)
            If Value Then
                TextBox1.BackColor = _BoxRoBackColor
                TextBox1.ForeColor = _BoxRoForeColor
                TextBox2.BackColor = _BoxRoBackColor
                TextBox2.ForeColor = _BoxRoForeColor
            Else
                TextBox1.BackColor = _BoxBackColor
                TextBox1.ForeColor = _BoxForeColor
                TextBox2.BackColor = _BoxBackColor
                TextBox2.ForeColor = _BoxForeColor
            End If
            Me.Invalidate()
            ' Refresh paints immediately so that the buttons switch between normal and greyed
            ' images without waiting.
            Me.Refresh()
        End Set
    End Property

    <Category("Box"), DefaultValue(False), Description("Indique si le nom du jour est affiché.")> _
    Public Property DayNameVisible() As Boolean
        Get
            Return _DayNameVisible
        End Get
        Set(ByVal Value As Boolean)
            _DayNameVisible = Value
            ' Rebuilds _DayNameText through f_Afficher_Date; the day name is drawn left of the box
            ' on the next paint.
            f_Afficher_Date()
        End Set
    End Property

    <Category("Box"), DefaultValue(True), Description("Indique si le bouton de picker des heures est visible.")> _
    Public Property TimeBtnVisible() As Boolean
        Get
            Return _TimeBtnVisible
        End Get
        Set(ByVal Value As Boolean)
            _TimeBtnVisible = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Calendrier"), DefaultValue(False), Description("Indique si les boutons de raccourci seront affichés à coté du calendrier.")> _
    Public Property CalButtonsVisible() As Boolean
        Get
            Return _CalButtonsVisible
        End Get
        Set(ByVal Value As Boolean)
            _CalButtonsVisible = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Calendrier"), DefaultValue(False), Description("Indique si les numéros de semaine seront affichés.")> _
    Public Property CalShowWeekNumbers() As Boolean
        Get
            Return _CalShowWeekNumbers
        End Get
        Set(ByVal Value As Boolean)
            _CalShowWeekNumbers = Value
        End Set
    End Property


    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CalendarOpened() As Boolean
        Get
            ' Lets callers tell whether the modal picker is currently up.
            Return _CalendarOpened
        End Get
    End Property

    <Localizable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shared Property Txt_Heure_Singulier() As String
        Get
            ' Shared across every instance, like the other text properties below.
            Return _Txt_Heure_Singulier
        End Get
        Set(ByVal Value As String)
            _Txt_Heure_Singulier = Value
        End Set
    End Property

    <Localizable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shared Property Txt_Heure_Pluriel() As String
        Get
            Return _Txt_Heure_Pluriel
        End Get
        Set(ByVal Value As String)
            _Txt_Heure_Pluriel = Value
        End Set
    End Property


    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Localizable(True)> _
    Public Shared Property Txt_Minute_Singulier() As String
        Get
            Return _Txt_Minute_Singulier
        End Get
        Set(ByVal Value As String)
            _Txt_Minute_Singulier = Value
        End Set
    End Property

    <Browsable(False), Localizable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Txt_Minute_Pluriel() As String
        Get
            Return _Txt_Minute_Pluriel
        End Get
        Set(ByVal Value As String)
            _Txt_Minute_Pluriel = Value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_IncorrectTime() As String
        Get
            Return _Msg_IncorrectTime
        End Get
        Set(ByVal Value As String)
            _Msg_IncorrectTime = Value
        End Set
    End Property

    <Browsable(False), Localizable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_IncorrectValue() As String
        Get
            Return _Msg_IncorrectValue
        End Get
        Set(ByVal Value As String)
            _Msg_IncorrectValue = Value
        End Set
    End Property

    <Localizable(True), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_MinMax() As String
        Get
            Return _Msg_MinMax
        End Get
        Set(ByVal Value As String)
            _Msg_MinMax = Value
        End Set
    End Property

    <Browsable(False), Localizable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Plages() As List(Of VSTimeSlot)
        Get
            Return _Plages
        End Get
        Set(ByVal value As List(Of VSTimeSlot))
            ' Stores the caller's list itself, so ClearPlages and AddPlage then modify that same
            ' list.
            _Plages = value
        End Set
    End Property

    <Category("Box"), DefaultValue(30), Description("Le creneau horaire dans la liste de sélection d'une heure.")> _
    Public Property Creneau() As Int16
        Get
            Return _Creneau
        End Get
        Set(ByVal value As Int16)
            ' Read each time the menu is built; must be positive, because it is the loop step in
            ' MenuContextuel_Heure_Ajouter_Plage.
            _Creneau = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Affiche_Ecart() As Boolean
        Get
            Return _blnAfficheEcart
        End Get
        Set(ByVal value As Boolean)
            ' When the menu is built, MenuContextuel_Heure_Ajouter_Plage recomputes this flag from
            ' the reference control, so a value set here holds only until then.
            _blnAfficheEcart = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Heure_Base() As Integer
        Get
            Return _intHeureBaseEcart
        End Get
        Set(ByVal value As Integer)
            ' Minutes since midnight; MenuContextuel_Heure_Construire overwrites it from the
            ' reference control whenever one is set.
            _intHeureBaseEcart = value
        End Set
    End Property

    ''' <summary>
    ''' Links this box to another whose Validated event moves this one forward, and whose time is
    ''' the base for the gap labels in the clock menu.
    ''' </summary>
    Public Property Controle_Reference() As VSDateTimeBox
        Get
            Return _ctlDateTimeReference
        End Get
        Set(ByVal value As VSDateTimeBox)
            ' Si argument à null, alors on "décolle", sinon on "colle"
            If value IsNot Nothing Then
                ' Décollage si c'était collé et est collé différemment
                If _ctlDateTimeReference IsNot value AndAlso _ctlDateTimeReference IsNot Nothing Then
                    ' Drops the old subscription first so a replaced reference no longer drives
                    ' this box.
                    RemoveHandler _ctlDateTimeReference.Validated, AddressOf ctlReferenceValidated
                End If

                ' collage
                AddHandler value.Validated, AddressOf ctlReferenceValidated
                ' Gap labels are switched on as soon as a reference is attached.
                _blnAfficheEcart = True
            Else
                ' Décollage
                If _ctlDateTimeReference IsNot Nothing Then
                    RemoveHandler _ctlDateTimeReference.Validated, AddressOf ctlReferenceValidated
                End If
                _blnAfficheEcart = False
            End If
            _ctlDateTimeReference = value
        End Set
    End Property

    ''' <summary>
    ''' Runs when the reference control's value is validated. If the reference is later than this
    ''' box, this box jumps to reference plus Creneau; for a reference at 10:00, this box at 09:00
    ''' and Creneau 30, the result is 10:30.
    ''' </summary>
    Private Sub ctlReferenceValidated(ByVal sender As Object, ByVal e As EventArgs)
        ' Goes through the BoxDate setter, so the new value is clamped and DateChanged is not
        ' raised.
        If _ctlDateTimeReference.BoxDate > BoxDate Then
            BoxDate = _ctlDateTimeReference.BoxDate.AddMinutes(_Creneau)
        End If

        Me.Invalidate(True)
        ' Base time in minutes since midnight; a reference at 10:00 gives 600.
        Me._intHeureBaseEcart = _ctlDateTimeReference.BoxTime.Hour * 60 + _ctlDateTimeReference.BoxTime.Minute
    End Sub
#End Region

#Region "Méthodes privées"

#Region "Dessin"
    ''' <summary>
    ''' Derives layout scale factors from the parent form's auto-scale dimensions.
    ''' </summary>
    Private Sub f_Init_ScaleFactor()
        If Me.ParentForm Is Nothing OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
            _XScaleFactor = 1.0F
            _YScaleFactor = 1.0F
        Else
            If Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Font Then
                ' Font mode is measured against a 6x13 font base; a form whose current dimensions
                ' are 7x15 gives about 1.167 and 1.154.
                _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 6.0F
                _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 13.0F
            ElseIf Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi Then
                ' Dpi mode is measured against 96 DPI; at 144 DPI both factors are 1.5.
                _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 96.0F
                _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 96.0F
            Else
                _XScaleFactor = 1.0F
                _YScaleFactor = 1.0F
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads only the images the current BoxDataType shows, sharing one ResourceManager when both
    ''' are needed; the other image is set to Nothing, which f_SetButtonsBounds and f_DrawButtons
    ''' treat as a plain square.
    ''' </summary>
    Private Sub f_LoadIcons()
        Dim rsm As ResourceManager = Nothing

        If _BoxDataType <> eDateTimeBoxDataType.Time Then
            ' The base name must match the embedded resource name in this assembly; GetObject
            ' returns Nothing for an unknown key, which then falls back to the outlined square.
            rsm = New ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
            _DateBtnImage = CType(rsm.GetObject("cal_calendrier16"), Image)
        Else
            _DateBtnImage = Nothing
        End If

        If Me._BoxDataType <> eDateTimeBoxDataType.Date Then
            If rsm Is Nothing Then
                rsm = New ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
            End If
            _TimeBtnImage = CType(rsm.GetObject("clock16"), Image)
        Else
            _TimeBtnImage = Nothing
        End If

        ' Stops OnPaint from reloading until BoxDataType changes or OnImageListHandleRecreated
        ' clears the flag.
        _ImageLoaded = True
    End Sub

    ''' <summary>
    ''' Positions and sizes the visible text boxes for the current type. Button widths come from
    ''' f_SetButtonsBounds, which OnPaint calls first.
    ''' </summary>
    Private Sub f_DrawTextBox()
        Dim l_BoxLeft As Integer = CInt(_BoxLeft * _XScaleFactor)
        Dim l_DateBoxWidth As Integer = CInt(_DateBoxWidth * _XScaleFactor)
        Dim l_TimeBoxWidth As Integer = CInt(_TimeBoxWidth * _XScaleFactor)

        With Me
            Select Case _BoxDataType
                Case eDateTimeBoxDataType.Date
                    With TextBox1
                        .Visible = True
                        .Top = 0
                        .Width = l_DateBoxWidth
                        If _BoxLeft > -1 Then
                            .Left = l_BoxLeft
                        Else
                            ' Right-aligned: with width 200, date box 80 and a 16-pixel button,
                            ' Left = 200 - 80 - 16 - 3 = 101, leaving a 3-pixel gap before the
                            ' button.
                            .Left = Me.Width - l_DateBoxWidth - _DateBtnBounds.Width - 3
                        End If
                        .Font = Me.Font
                    End With
                    TextBox2.Visible = False
                Case eDateTimeBoxDataType.DateTime
                    With TextBox1
                        .Visible = True
                        .Top = 0
                        .Width = l_DateBoxWidth
                        If _BoxLeft > -1 Then
                            .Left = l_BoxLeft
                        Else
                            If _TimeBtnVisible Then
                                ' Date, date button, time box and time button are packed against
                                ' the right edge; with width 200, boxes 80 and 36 and buttons 16,
                                ' Left = 200 - 80 - 16 - 36 - 16 - 9 = 43.
                                .Left = Me.Width - l_DateBoxWidth - _DateBtnBounds.Width - l_TimeBoxWidth - _TimeBtnBounds.Width - 9
                            Else
                                .Left = Me.Width - l_DateBoxWidth - _DateBtnBounds.Width - l_TimeBoxWidth - 6
                            End If
                        End If
                        .Font = Me.Font
                    End With

                    With TextBox2
                        .Visible = True
                        .Top = 0
                        .Width = l_TimeBoxWidth
                        If _BoxLeft > -1 Then
                            ' With a fixed BoxLeft the time box follows the date box and its
                            ' button, 6 pixels further on.
                            .Left = l_BoxLeft + l_DateBoxWidth + _DateBtnBounds.Width + 6
                        Else
                            If _TimeBtnVisible Then
                                .Left = Me.Width - .Width - _TimeBtnBounds.Width - 3
                            Else
                                .Left = Me.Width - .Width
                            End If
                        End If
                        .Font = Me.Font
                    End With
                Case eDateTimeBoxDataType.Time
                    TextBox1.Visible = False
                    With TextBox2
                        .Visible = True
                        .Top = 0
                        .Width = l_TimeBoxWidth
                        If _BoxLeft > -1 Then
                            .Left = l_BoxLeft
                        Else
                            If _TimeBtnVisible Then
                                .Left = Me.Width - .Width - _TimeBtnBounds.Width - 3
                            Else
                                .Left = Me.Width - .Width
                            End If
                        End If
                        .Font = Me.Font
                    End With
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Draws the label in the strip left of the first visible box, vertically centred and trimmed
    ''' with an ellipsis, then the optional underline across that strip.
    ''' </summary>
    Private Sub f_DrawLabel(ByVal g As Graphics)
        Dim txt_brush As SolidBrush
        Dim r As New Rectangle

        If Me.Enabled Then
            txt_brush = New SolidBrush(Me.ForeColor)
        Else
            txt_brush = New SolidBrush(SystemColors.GrayText)
        End If

        r.X = 0
        r.Y = 0
        ' In Time mode TextBox1 is hidden, so the label ends at the time box instead.
        If _BoxDataType = eDateTimeBoxDataType.Time Then
            r.Width = TextBox2.Left
        Else
            r.Width = TextBox1.Left
        End If

        r.Height = Me.Height
        _LabelFormat.Alignment = _LabelAlignment
        _LabelFormat.LineAlignment = StringAlignment.Center
        g.DrawString(_LabelText, _LabelFont, txt_brush, r, _LabelFormat)
        txt_brush.Dispose()

        ' The underline spans from 0 to the box's left edge along the bottom pixel row.
        If _LabelUnderline Then
            Dim p1 As New Point(0, Me.Height - 1)
            Dim p2 As New Point(r.Width, Me.Height - 1)
            Dim line_pen As New Pen(_LineColor)
            g.DrawLine(line_pen, p1, p2)
            line_pen.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Draws the abbreviated day name right-aligned just left of the box, over the end of the label
    ''' strip.
    ''' </summary>
    Private Sub f_DrawDayNameText(ByVal g As Graphics)
        Dim txt_brush As New SolidBrush(_LeftTextForeColor)
        Dim r As New Rectangle

        If _DayNameText.Length = 0 Then txt_brush.Dispose() : Exit Sub

        ' Width is the measured text width rounded up, so the rectangle ends exactly at the box's
        ' left edge.
        r.Width = Convert.ToInt32(Math.Ceiling(g.MeasureString(_DayNameText, Me.Font).Width))
        If _BoxDataType = eDateTimeBoxDataType.Time Then
            r.X = TextBox2.Left - r.Width
        Else
            r.X = TextBox1.Left - r.Width
        End If
        r.Y = 2
        r.Height = Me.Height - 2
        ' Changes the shared _LabelFormat; f_DrawLabel runs earlier in OnPaint and sets its own
        ' alignments each time, so the change does not carry into the label.
        _LabelFormat.Alignment = StringAlignment.Far
        _LabelFormat.LineAlignment = StringAlignment.Near
        g.DrawString(_DayNameText, Me.Font, txt_brush, r, _LabelFormat)
        txt_brush.Dispose()
    End Sub

    ''' <summary>
    ''' Sizes both button rectangles from their images, or from a square of Height - 2 when there is
    ''' none, scaled by the current factors, and centres them vertically.
    ''' </summary>
    Private Sub f_SetButtonsBounds()
        Dim imgSize As Size

        If _DateBtnImage Is Nothing Then
            imgSize = New Size(Me.Height - 2, Me.Height - 2)
        Else
            imgSize = _DateBtnImage.Size
        End If
        imgSize.Width = CInt(imgSize.Width * _XScaleFactor)
        imgSize.Height = CInt(imgSize.Height * _YScaleFactor)

        ' Vertical centring one pixel up: with height 20 and a 16-pixel image, (20 - 16) \ 2 - 1 =
        ' 1.
        _DateBtnBounds.Y = CInt(Me.Height - imgSize.Height) \ 2 - 1
        _DateBtnBounds.Width = imgSize.Width
        _DateBtnBounds.Height = imgSize.Height

        If _TimeBtnImage Is Nothing Then
            imgSize = New Size(Me.Height - 2, Me.Height - 2)
        Else
            imgSize = _TimeBtnImage.Size
        End If
        imgSize.Width = CInt(imgSize.Width * _XScaleFactor)
        imgSize.Height = CInt(imgSize.Height * _YScaleFactor)

        _TimeBtnBounds.Y = CInt(Me.Height - imgSize.Height) \ 2 - 1
        _TimeBtnBounds.Width = imgSize.Width
        _TimeBtnBounds.Height = imgSize.Height
    End Sub

    ''' <summary>
    ''' Places each button 3 pixels right of its text box and paints it: pushed highlight when
    ''' pressed, greyed image when read-only or disabled, an outlined square when there is no image.
    ''' </summary>
    Private Sub f_DrawButtons(ByVal g As Graphics)
        Dim myPen As Pen
        Dim l_DateBoxWidth As Integer = CInt(_DateBoxWidth * _XScaleFactor)
        Dim l_TimeBoxWidth As Integer = CInt(_TimeBoxWidth * _XScaleFactor)

        If _BoxDataType <> eDateTimeBoxDataType.Time Then
            ' X is fixed here rather than in f_SetButtonsBounds because it depends on
            ' TextBox1.Left, set by f_DrawTextBox just before.
            _DateBtnBounds.X = TextBox1.Left + l_DateBoxWidth + 3
            If _DateBtnImage Is Nothing Then
                myPen = New Pen(Color.Black, 1)
                g.DrawRectangle(myPen, _DateBtnBounds)
                myPen.Dispose()
            Else
                If _DateBtnClic Then
                    _ColorMan.DrawButtonHighlight(g, _DateBtnBounds, False, VSColorManager.HighlightMode.Pushed)
                End If
                ' Reads TextBox1.ReadOnly for the date button and TextBox2.ReadOnly for the time
                ' button; the ReadOnly setter keeps both equal.
                If Not TextBox1.ReadOnly AndAlso Me.Enabled Then
                    g.DrawImage(_DateBtnImage, _DateBtnBounds)
                Else
                    _ColorMan.DrawImageDisabled(g, _DateBtnImage, _DateBtnBounds, Me.BackColor)
                End If
            End If
        End If

        If _BoxDataType <> eDateTimeBoxDataType.Date AndAlso _TimeBtnVisible Then
            _TimeBtnBounds.X = TextBox2.Left + l_TimeBoxWidth + 3
            If _TimeBtnImage Is Nothing Then
                myPen = New Pen(Color.Black, 1)
                g.DrawRectangle(myPen, _TimeBtnBounds)
                myPen.Dispose()
            Else
                If _TimeBtnClic Then
                    _ColorMan.DrawButtonHighlight(g, _TimeBtnBounds, False, VSColorManager.HighlightMode.Pushed)
                End If
                If Not TextBox2.ReadOnly AndAlso Me.Enabled Then
                    g.DrawImage(_TimeBtnImage, _TimeBtnBounds)
                Else
                    _ColorMan.DrawImageDisabled(g, _TimeBtnImage, _TimeBtnBounds, Me.BackColor)
                End If
            End If
        End If
    End Sub
#End Region

#Region "Saisie"
    ''' <summary>
    ''' Fixed display formats plus the time regex; called from BoxDataType, so the type change and
    ''' the format reset go together.
    ''' </summary>
    Private Sub f_Init_BoxFormat()
        _BoxDateFormat = "d"
        _BoxTimeFormat = "HH:mm"
        _BoxDateTimeFormat = "g"
        ' After f_Valider_Saisie_Heure turns "h" into ":", the input matches "point" (digits,
        ' colons, digits, as "14:30"), or "entier" (one leading char then digits or colons, as
        ' "1430" or "9:"); the "heure" group can no longer match then.
        _BoxTimeRegex = New Regex("^[\s]{0,}((?<point>([\d]{1,})[\s]*:+[\s]*([\d]{1,})))?((?<heure>([\d]{1,})[\s]*[h|H][\s]{0,}([\d]{0,})))?((?<entier>[^h|H][\d^h^:]*))?$", RegexOptions.IgnoreCase)
    End Sub

    ''' <summary>
    ''' Lets users type a date as eight bare digits: with "/" as separator, "12345678" becomes
    ''' "12/34/5678" before parsing. Any other length, or text already holding a separator, is left
    ''' as is.
    ''' </summary>
    Private Sub f_Add_Separator()
        Dim txt As String = TextBox1.Text.Trim
        If txt.IndexOf(_DateTimeInfo.DateSeparator) = -1 AndAlso txt.Length = 8 Then
            TextBox1.Text = txt.Substring(0, 2) & _DateTimeInfo.DateSeparator & txt.Substring(2, 2) & _DateTimeInfo.DateSeparator & txt.Substring(4, 4)
        End If
    End Sub

    ''' <summary>
    ''' Commits a parsed value without clamping, raising DateChanged only when the value really
    ''' changes; the display is refreshed in both cases to normalize the typed text.
    ''' </summary>
    Private Sub f_Changer_Date(ByVal p_Date As DateTime)
        If _BoxDate <> p_Date Then
            _BoxDate = p_Date
            Me.f_Afficher_Date()
            RaiseEvent DateChanged(Me, New EventArgs())
        Else
            Me.f_Afficher_Date()
        End If
    End Sub

    ''' <summary>
    ''' Text form written back to string data sources by OnBindingParse.
    ''' </summary>
    Private Function f_Format_Date_ISO(ByVal p_Date As DateTime) As String
        Return p_Date.ToString("yyyy-MM-dd HH:mm:ss")
    End Function
#End Region

    ''' <summary>
    ''' Writes _BoxDate into both boxes, or clears them for the null date, and recomputes the day
    ''' name.
    ''' </summary>
    Private Sub f_Afficher_Date()
        ' Only the date part is compared, so a Time-mode value (null date plus a time) counts as
        ' empty for the date box but still shows its time.
        If _BoxDate.Date = INTERNAL_NULLDATE Then
            _DayNameText = ""
            TextBox1.Text = ""
            If _BoxDataType = eDateTimeBoxDataType.Time Then
                TextBox2.Text = _BoxDate.ToString(_BoxTimeFormat)
            Else
                TextBox2.Text = ""
            End If
        Else
            ' "ddd" gives the current culture's abbreviated day name.
            _DayNameText = CStr(IIf(_DayNameVisible, _BoxDate.ToString("ddd"), ""))
            TextBox1.Text = _BoxDate.ToString(_BoxDateFormat)
            TextBox2.Text = _BoxDate.ToString(_BoxTimeFormat)
        End If

        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Shows a new modal VSPickerCalendar at the date button, seeded with the typed date or today,
    ''' and commits the chosen date through f_Changer_Date.
    ''' </summary>
    Private Sub f_Ouvrir_calendrier()
        Dim r As Rectangle
        Dim myDate As DateTime
        Dim MinutesDecalage As Integer = 0

        _oCalendar = New VSPickerCalendar()

        With _oCalendar
            .MinDate = _MinDate
            .MaxDate = _MaxDate

            'proprietes d'affichage
            .BackColor = _CalBackColor
            .ForeColor = _CalForeColor
            .TitleBackColor = _CalTitleBackColor
            .TitleForeColor = _CalTitleForeColor
            .TrailingForeColor = _CalTrailingForeColor
            .ButtonsVisible = _CalButtonsVisible
            .ShowWeekNumbers = _CalShowWeekNumbers

            r = Me.RectangleToScreen(_DateBtnBounds)

            .Location = r.Location
            ' Unparsable text silently seeds the picker with today instead of showing an error.
            If TextBox1.Text.Length = 0 Then
                .CurrentDate = Today
            Else
                Try
                    ' Le problème 6707 nécessite un rajout de Globalization.DateTimeStyles.AllowWhiteSpaces
                    .CurrentDate = DateTime.Parse(TextBox1.Text, _DateTimeInfo, Globalization.DateTimeStyles.AllowWhiteSpaces)
                Catch ex As Exception
                    .CurrentDate = Today
                End Try
            End If

            _CalendarOpened = True
            If .ShowDialog() = DialogResult.OK Then
                myDate = _oCalendar.CurrentDate
                ' The picker returns a midnight value; for DateTime types, a valid time already in
                ' TextBox2 is kept, e.g. "09:15" adds 555 minutes. An invalid time leaves the date
                ' at midnight.
                If _BoxDataType <> eDateTimeBoxDataType.Date AndAlso myDate.TimeOfDay = New TimeSpan AndAlso f_Valider_Saisie_Heure(MinutesDecalage) Then
                    myDate = myDate.AddMinutes(MinutesDecalage)
                End If
                f_Changer_Date(myDate)
                ' After a date is picked, focus goes to the time box when there is one; otherwise
                ' to the next control on the form, falling back to the date box if there is no
                ' form.
                If _BoxDataType <> eDateTimeBoxDataType.Date Then
                    TextBox2.Focus()
                Else
                    Try
                        Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                        Me.ParentForm.ActiveControl.Focus()
                    Catch ex As Exception
                        TextBox1.Focus()
                    End Try
                End If
            Else
                ' On cancel, focus returns to the date box with no selection and the value is
                ' unchanged.
                TextBox1.Focus()
                TextBox1.SelectionLength = 0
            End If
            _CalendarOpened = False
            ' The picker is created again on each opening and disposed here after the dialog
            ' closes.
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Opens the time menu under the clock button after moving the caret to the end of TextBox2;
    ''' the Opening event then rebuilds the items.
    ''' </summary>
    Private Sub f_Ouvrir_Menu_Contextuel_Heures()
        ' In DateTime mode there is nothing to attach a time to without a date, so the menu does
        ' not open.
        If _BoxDataType = eDateTimeBoxDataType.DateTime AndAlso _BoxDate = INTERNAL_NULLDATE Then Exit Sub

        With TextBox2
            .Focus()
            .SelectionStart = .TextLength
            .SelectionLength = 0
            .ScrollToCaret()
        End With

        cms_Heure.Visible = True

        ' Coordinates are client coordinates of this control; the menu is placed at the button's X
        ' and 11 pixels above its top.
        cms_Heure.Show(Me, _TimeBtnBounds.X, _TimeBtnBounds.Y - 11)
        cms_Heure.Focus()
    End Sub

    ''' <summary>
    ''' Rebuilds all menu items on each opening from Plages, the typed time and the reference
    ''' control.
    ''' </summary>
    Private Sub MenuContextuel_Heure_Construire(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim p As VSTimeSlot
        Dim bLine As Boolean = False
        Dim bHeure_Correcte As Boolean = False
        Dim MinutesDecalage As Integer = 0

        cms_Heure.Items.Clear()
        _First_cms_Item = Nothing
        _Last_cms_Item = Nothing
        _Current_cms_Item = Nothing
        _Green_cms_Item = Nothing
        _Nb_Items_After_Current = 0
        ' The renderer flag stays false during building and until cms_Heure_Opened has set the
        ' initial selection; the cast requires cms_Heure's Renderer to be a cms_Renderer.
        DirectCast(cms_Heure.Renderer, cms_Renderer).cms_Ouvert = False


        bHeure_Correcte = f_Valider_Saisie_Heure(MinutesDecalage)
        ' An unreadable typed time counts as 00:00, so only a 00:00 entry can become the current
        ' item and none becomes green.
        If Not bHeure_Correcte Then MinutesDecalage = 0

        'heure de la texdtbox de reference pour une saisie d'heure de plage
        If _ctlDateTimeReference IsNot Nothing Then
            ' Recomputed at each opening so the gaps follow the reference's current time; a
            ' reference at 08:30 gives 510.
            Me._intHeureBaseEcart = _
                New TimeSpan(_ctlDateTimeReference.BoxTime.Ticks).TotalMinutes
        End If

        ' With no slots, one default VSTimeSlot supplies the whole range.
        If _Plages.Count = 0 Then
            'pas de plages horaires, on affiche une heure pour couvrir la journee entiere
            p = New VSTimeSlot
            MenuContextuel_Heure_Ajouter_Plage(p, MinutesDecalage, bHeure_Correcte)
        Else
            'parcours des plages et creation du menu
            For Each p In _Plages
                ' Separators go only between entries, so a slot wholly before the reference adds none.
                If bLine And cms_Heure.Items.Count > 0 AndAlso TypeOf cms_Heure.Items(cms_Heure.Items.Count - 1) Is ToolStripMenuItem Then
                    cms_Heure.Items.Add("-")
                End If
                bLine = True
                MenuContextuel_Heure_Ajouter_Plage(p, MinutesDecalage, bHeure_Correcte)
            Next
        End If

        ' Because separators only go after an entry, the first entry is a menu item. When every
        ' time lies before the reference, the list is empty and neither is set.
        If cms_Heure.Items.Count > 0 Then
            Me._First_cms_Item = CType(cms_Heure.Items(0), ToolStripMenuItem)
            Me._Last_cms_Item = TryCast(cms_Heure.Items(cms_Heure.Items.Count - 1), ToolStripMenuItem)
        End If

        'gestion de l'affichage du menu
        If Me._blnAfficheEcart Then
            ' A wider menu when gap labels are shown; the flag was just recomputed by
            ' MenuContextuel_Heure_Ajouter_Plage.
            cms_Heure.Width = 150
        Else
            cms_Heure.Width = 50
        End If
    End Sub

    ''' <summary>
    ''' Adds one entry per Creneau step from FromTime to ToTime inclusive, tags each with its
    ''' TimeSpan, and tracks the current and exact-match entries.
    ''' </summary>
    Private Sub MenuContextuel_Heure_Ajouter_Plage(ByVal p_Plage As VSTimeSlot, ByVal p_MinutesAvant As Integer, ByVal p_HeureCorrecte As Boolean)
        Dim intMinutesEcart As Double
        Dim o_cms_Item As ToolStripMenuItem
        Dim strItemText As String
        Dim intervalle As New TimeSpan(0, _Creneau, 0)
        Dim ecart As New TimeSpan()
        intMinutesEcart = 0


        'ecart calculé sur la prise en compte de la même date stricte
        If _ctlDateTimeReference IsNot Nothing Then
            ' Gaps only make sense on the same calendar day, so labels are shown only when both
            ' boxes hold the same date.
            Me._blnAfficheEcart = _ctlDateTimeReference.BoxDate.Date = BoxDate.Date
        Else
            Me._blnAfficheEcart = False
        End If

        'parcours de la plage pendant l'intervalle
        ecart = p_Plage.FromTime
        ' Inclusive end: 08:00 to 10:00 with Creneau 30 yields 08:00, 08:30, 09:00, 09:30 and
        ' 10:00.
        While ecart <= p_Plage.ToTime
            strItemText = ecart.ToString("hh\:mm")

            If _blnAfficheEcart Then
                ' With the reference at 08:30 (510), 08:00 is skipped, 08:30 gets "0" with the
                ' singular minute text, 09:00 "30" with the plural, 09:30 becomes 60 / 60 = 1 with
                ' the singular hour text, and 10:00 becomes 1.5, still singular since it is under
                ' 2.
                intMinutesEcart = ecart.TotalMinutes - _intHeureBaseEcart
                If intMinutesEcart < 0 Then
                    'on saute l'ajout de l'heure si l'ecrat est négatif
                    ecart = ecart.Add(intervalle)
                    Continue While
                ElseIf intMinutesEcart < 2 Then
                    strItemText &= "  (" & intMinutesEcart & " " & _Txt_Minute_Singulier & ")"
                ElseIf intMinutesEcart < 60 Then
                    strItemText &= "  (" & intMinutesEcart & " " & _Txt_Minute_Pluriel & ")"
                Else
                    ' Division keeps the fraction, so 90 minutes reads "1.5"; the number is
                    ' written in the current culture's format.
                    intMinutesEcart = intMinutesEcart / 60
                    If intMinutesEcart < 2 Then
                        strItemText &= "  (" & intMinutesEcart & " " & _Txt_Heure_Singulier & ")"
                    Else
                        strItemText &= "  (" & intMinutesEcart & " " & _Txt_Heure_Pluriel & ")"
                    End If
                End If
            End If

            'création de l'item
            o_cms_Item = DirectCast(cms_Heure.Items.Add(strItemText, Nothing, AddressOf MenuContextuel_Heure_Changer), _
                                    ToolStripMenuItem)

            'stocker l'heure dans un tag
            o_cms_Item.Tag = New TimeSpan(ecart.Ticks)

            ' Keeps the last entry not after the typed time and counts the entries that follow it;
            ' typed 09:10 (550) over 08:00 to 10:00 by 30 makes 09:00 current with 2 entries after
            ' it.
            If p_MinutesAvant >= ecart.TotalMinutes Then
                'Si on est avant ou équivalent à la date en cours, on le consigne
                _Current_cms_Item = o_cms_Item
                _Nb_Items_After_Current = 0
            ElseIf _Current_cms_Item IsNot Nothing Then
                'Si on a déjà un élément en cours, et que l'item est APRES, on le consigne
                _Nb_Items_After_Current += 1
            End If

            ' Only an exact, valid match is painted green; 09:10 matches no entry in the example
            ' above, 09:00 would.
            If p_HeureCorrecte AndAlso p_MinutesAvant = ecart.TotalMinutes Then
                _Green_cms_Item = o_cms_Item
            End If
            ecart = ecart.Add(intervalle)
        End While
    End Sub

    ''' <summary>
    ''' Click handler for menu entries: writes the chosen time into TextBox2 and commits it at once.
    ''' </summary>
    Private Sub MenuContextuel_Heure_Changer(ByVal sender As Object, ByVal e As EventArgs)
        With TextBox2
            ' Entries built by MenuContextuel_Heure_Ajouter_Plage carry a TimeSpan tag; formatting
            ' from it drops the gap text that follows the time in the entry's caption.
            If DirectCast(sender, ToolStripMenuItem).Tag IsNot Nothing Then
                'cas spécia pour remplir l'heure dans 
                'une plage à partir d'une autre par valeur ecart
                .Text = CType(DirectCast(sender, ToolStripMenuItem).Tag, TimeSpan).ToString("hh':'mm")
            Else
                .Text = sender.ToString
            End If
            ' Passing True skips the min/max check, as the Enter key does.
            f_Valider_Saisie(True)
            .Focus()
            .SelectionStart = .TextLength
            .SelectionLength = 0
            .ScrollToCaret()
        End With
    End Sub

#Region "Validation de saisie"
    ''' <summary>
    ''' Overridable entry point; its flag is passed on as p_saut_date_heure, so True skips the
    ''' min/max check.
    ''' </summary>
    Protected Overridable Function f_Valider_Saisie(ByVal p_Valider_MinMax As Boolean) As Boolean
        Return f_Valider_Saisie(p_Valider_MinMax, Nothing)
    End Function

    ''' <summary>
    ''' Parses the visible boxes into a date, commits it through f_Changer_Date and returns it
    ''' through p_Value. On failure it shows a message, restores the text from the unchanged
    ''' _BoxDate and returns False.
    ''' </summary>
    Private Function f_Valider_Saisie(ByVal p_saut_date_heure As Boolean, ByRef p_Value As Object) As Boolean
        Dim MinutesDecalage As Integer = 0

        Dim myDate As DateTime
        ' Time mode keeps the stored date part (normally the null date) and replaces only the
        ' time; no min/max check runs in this branch.
        If _BoxDataType = eDateTimeBoxDataType.Time Then
            'récupération de l'heure
            If Not f_Valider_Saisie_Heure(MinutesDecalage) Then
                f_Afficher_message(2)
                f_Afficher_Date()
                Return False
            End If
            ' Calls f_Afficher_message before f_Afficher_Date in each failure path, so the message
            ' still shows the rejected text.
            myDate = _BoxDate.Date.AddMinutes(MinutesDecalage)
        Else
            If TextBox1.Text.Trim.Length > 0 Then
                Try
                    ' Inserts separators into eight bare digits before parsing; AllowWhiteSpaces
                    ' tolerates padding around the parts.
                    f_Add_Separator()
                    ' Le problème 6707 nécessite un rajout de Globalization.DateTimeStyles.AllowWhiteSpaces
                    myDate = DateTime.Parse(TextBox1.Text, _DateTimeInfo, Globalization.DateTimeStyles.AllowWhiteSpaces)
                Catch ex As Exception
                    TextBox1.Select(0, TextBox1.Text.Length)
                    f_Afficher_message(0)
                    f_Afficher_Date()
                    Return False
                End Try

                If _BoxDataType = eDateTimeBoxDataType.DateTime Then
                    If Not f_Valider_Saisie_Heure(MinutesDecalage) Then
                        f_Afficher_message(2)
                        f_Afficher_Date()
                        Return False
                    End If

                    myDate = myDate.AddMinutes(MinutesDecalage)
                End If

                ' The range check covers the combined date and time for DateTime types; it is
                ' skipped when the flag is True, as when focus moves between the two boxes.
                If Not p_saut_date_heure Then
                    If myDate < _MinDate Or myDate > _MaxDate Then
                        TextBox1.Select(1, TextBox1.Text.Length)
                        f_Afficher_message(1)
                        f_Afficher_Date()
                        Return False
                    End If
                End If
            Else
                ' An empty date box means "no value" even if TextBox2 holds a time.
                myDate = INTERNAL_NULLDATE
            End If
        End If

        ' Commits without BoxDate's clamping; the range has already been checked here unless
        ' skipped.
        f_Changer_Date(myDate)
        p_Value = myDate
        Return True
    End Function

    ''' <summary>
    ''' Reads TextBox2 into minutes since midnight. Returns False when nothing usable was found, but
    ''' an empty box or a real 00:00 are valid with 0 minutes.
    ''' </summary>
    Private Function f_Valider_Saisie_Heure(ByRef p_intMinutes As Integer) As Boolean
        Dim AbsoluteHour As Boolean

        ' Lowercasing and turning "h" into ":" make "14h30" read as "14:30" and "9h" as "9:", so
        ' every form reaches the colon parser.
        Dim m As Match = _BoxTimeRegex.Match(TextBox2.Text.ToLower.Replace("h", ":"))
        Dim heure As String = m.Groups("entier").Value.Trim
        Dim pointH As String = m.Groups("point").Value.Trim '4:20
        p_intMinutes = 0
        AbsoluteHour = False
        Dim bConversionIsOk As Boolean = False

        ' Empty text is a valid midnight, which lets the time box be left blank.
        If TextBox2.Text.Trim.Length = 0 Then
            p_intMinutes = 0
            AbsoluteHour = True
            bConversionIsOk = True
        ElseIf heure <> String.Empty Then
            If InStr(heure, ":") > 0 Then
                'cas d'une valeur suivante : HH:mm
                bConversionIsOk = Me.f_Extraire_Saisie_Heure(p_intMinutes, heure)
                If bConversionIsOk AndAlso p_intMinutes = 0 Then AbsoluteHour = True
            Else
                ' Bare digits are split by length: "9" and "14" become hours ("9:" is 540), "930"
                ' becomes "9:30" (570), "1430" becomes "14:30" (870); five or more digits give no
                ' value and the input is rejected.
                Select Case heure.Length 'Debug 20827
                    Case 1, 2 'cas d'une valeur suivante : H, HH
                        heure &= ":"
                    Case 3 'cas d'une valeur suivante : HMM
                        heure = heure.Substring(0, 1) & ":" & heure.Substring(1)
                    Case 4 'cas d'une valeur suivante : HHMM
                        heure = heure.Substring(0, 2) & ":" & heure.Substring(2)
                    Case Else
                        heure = String.Empty
                        p_intMinutes = 0
                End Select
                If heure <> String.Empty Then
                    bConversionIsOk = Me.f_Extraire_Saisie_Heure(p_intMinutes, heure)
                    If bConversionIsOk AndAlso p_intMinutes = 0 Then AbsoluteHour = True
                End If
            End If
        ElseIf pointH <> "" Then
            'cas d'une valeur suivante : HH:mm
            bConversionIsOk = Me.f_Extraire_Saisie_Heure(p_intMinutes, pointH)
            If bConversionIsOk AndAlso p_intMinutes = 0 Then AbsoluteHour = True
        End If

        ' 0 minutes is ambiguous: it is accepted only when it came from an actual 00:00 parse, so
        ' "25" (rejected by f_Extraire_Saisie_Heure) or "12345" return False.
        If Not AbsoluteHour AndAlso p_intMinutes = 0 Then
            'echec de la conversion pour valeur trouvée
            ':= on n'est pas dans le cas d'un échec de conversion
            'sur une heure trouvée 
            'OU
            'on est dans le cas de 00 as entier : c'est valide
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Converts "H:mm"-shaped text into minutes: hours must be 0 to 23 and minutes 0 to 59, either
    ''' part may be empty; "9:" gives 540 and ":30" gives 30. An out-of-range part resets the result
    ''' to 0 and returns False.
    ''' </summary>
    Private Function f_Extraire_Saisie_Heure(ByRef p_intMinutes As Integer, ByVal p_chaine_points As String) As Boolean
        'à ce niveau, des la chaîne de caractère est dans la forme suivante : HH:mm
        Dim myTimes As String() = p_chaine_points.Split(":")
        'reset du résultat
        p_intMinutes = 0
        If myTimes(0).Length > 0 Then
            ' Requires a colon in the text, since the second element is read unconditionally.
            If Int32.Parse(myTimes(0).Trim) > 23 Then
                p_intMinutes = 0
                Return False
            Else
                p_intMinutes = Int32.Parse(myTimes(0)) * 60
            End If
        End If
        If myTimes(1).Length > 0 Then
            If Int32.Parse(myTimes(1).Trim) > 59 Then
                p_intMinutes = 0
                Return False
            Else
                p_intMinutes += Int32.Parse(myTimes(1))
            End If
        End If

        Return True
    End Function

#End Region

    ''' <summary>
    ''' Index 1 is the min/max message, 2 a bad time, anything else a bad date followed by the date
    ''' box text.
    ''' </summary>
    Private Sub f_Afficher_message(ByVal Index As Integer)
        Dim s_Date As String
        Dim sTest As String

        Select Case Index
            Case 1
                If _BoxDataType = eDateTimeBoxDataType.DateTime Then
                    s_Date = _BoxDateTimeFormat
                Else
                    s_Date = _BoxDateFormat
                End If

                If _Msg_MinMax.Length > 0 Then
                    ' Custom text uses %1 and %2 for the bounds, formatted like the control's
                    ' value.
                    sTest = _Msg_MinMax.Replace("%1", _MinDate.ToString(s_Date))
                    sTest = sTest.Replace("%2", _MaxDate.ToString(s_Date))
                Else
                    sTest = "La date doit être comprise entre le " & _MinDate.ToString(s_Date) & " et le " & _MaxDate.ToString(s_Date) & "."
                End If
            Case 2
                If _Msg_IncorrectTime.Length > 0 Then
                    sTest = _Msg_IncorrectTime
                Else
                    sTest = "Heure incorrecte. Veuillez saisir au format Heures:Minutes."
                End If
            Case Else
                If _Msg_IncorrectValue.Length > 0 Then
                    sTest = _Msg_IncorrectValue & " : " & TextBox1.Text
                Else
                    sTest = "Date incorrecte : " & TextBox1.Text
                End If
        End Select

        ' Modal message box, titled with the control's label text.
        MsgBox(sTest, MsgBoxStyle.Exclamation, LabelText)

    End Sub

#End Region

#Region "Méthodes publiques"
    ''' <summary>
    ''' Places a popup of FormSize at the date button's screen position, shifted left or up when it
    ''' would pass the working area's width or height; a button at X 1800 with a 300-wide form in a
    ''' 1920-wide area gives X 1620.
    ''' </summary>
    Public Function f_Calculer_PopUp_Location(ByVal FormSize As Size, ByVal BtnBounds As Rectangle) As Point
        Dim rBtn As Rectangle = Me.RectangleToScreen(_DateBtnBounds)
        Dim rScreen As Rectangle = SystemInformation.WorkingArea()
        Dim p As New Point

        If rBtn.Left + FormSize.Width > rScreen.Width Then
            p.X = rScreen.Width - FormSize.Width
        Else
            p.X = rBtn.Left
        End If

        If rBtn.Top + FormSize.Height > rScreen.Height Then
            p.Y = rScreen.Height - FormSize.Height
        Else
            p.Y = rBtn.Top
        End If

        Return p
    End Function

    ''' <summary>
    ''' Binds BoxDate to a data source member; the Format and Parse handlers map database nulls and
    ''' strings to and from INTERNAL_NULLDATE.
    ''' </summary>
    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        ' Writes go through the BoxDate setter, so bound values are clamped to MinDate and
        ' MaxDate.
        Dim myBinding As New Binding("BoxDate", DataSource, DataMember)
        Me.DataBindings.Add(myBinding)
        AddHandler myBinding.Format, AddressOf OnBindingFormat
        AddHandler myBinding.Parse, AddressOf OnBindingParse
    End Sub

    Public Function Get_LeftPopUp_Location(ByVal FormSize As Size) As Point
        Return f_Calculer_PopUp_Location(FormSize, _DateBtnBounds)
    End Function

    ''' <summary>
    ''' Clears the value without clamping and without raising DateChanged.
    ''' </summary>
    Public Sub SetNullDate()
        _BoxDate = INTERNAL_NULLDATE
        f_Afficher_Date()
    End Sub

    ''' <summary>
    ''' Compares the full value, so a Time-mode value (null date plus a non-zero time) is not
    ''' reported as null.
    ''' </summary>
    Public Function IsNullDate() As Boolean
        Return _BoxDate = INTERNAL_NULLDATE
    End Function

    ''' <summary>
    ''' Applies the same horizontal scale as layout; a width of 200 at 144 DPI in Dpi mode becomes
    ''' 300.
    ''' </summary>
    Public Sub SetNewWidth(ByVal p_Width As Integer)
        f_Init_ScaleFactor()
        Me.Width = CInt(p_Width * _XScaleFactor)
    End Sub

    ''' <summary>
    ''' Clears the list currently held by Plages; the next menu opening shows the default slot.
    ''' </summary>
    Public Sub ClearPlages()
        _Plages.Clear()
    End Sub

    Public Sub AddPlage(ByVal p_Plage As VSTimeSlot)
        _Plages.Add(p_Plage)
    End Sub

#End Region

#Region "Overrides"
    ''' <summary>
    ''' Forces f_LoadIcons to run again on the next paint.
    ''' </summary>
    Private Sub OnImageListHandleRecreated(ByVal sender As Object, ByVal e As EventArgs)
        _ImageLoaded = False
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Paint drives the layout: scale factors, icons, height, button sizes, text box positions,
    ''' then label, day name and buttons, in this order because each step reads what the previous
    ''' one set.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        f_Init_ScaleFactor()

        If Not _ImageLoaded Then
            f_LoadIcons()
        End If

        ' The control's height is locked to the date box's height, even in Time mode where that
        ' box is hidden.
        Me.Height = TextBox1.Height

        f_SetButtonsBounds()
        f_DrawTextBox()
        f_DrawLabel(pe.Graphics)
        f_DrawDayNameText(pe.Graphics)
        f_DrawButtons(pe.Graphics)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Press only: marks the button pressed and repaints it; the action runs on release in
    ''' OnMouseUp.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If Me.DesignMode Then Exit Sub

        If _DateBtnBounds.Contains(e.X, e.Y) AndAlso Not TextBox1.ReadOnly AndAlso _BoxDataType <> eDateTimeBoxDataType.Time Then
            _DateBtnClic = True
            Me.Invalidate(_DateBtnBounds)
        ElseIf _TimeBtnBounds.Contains(e.X, e.Y) AndAlso Not TextBox2.ReadOnly AndAlso _BoxDataType <> eDateTimeBoxDataType.Date Then
            _TimeBtnClic = True
            Me.Invalidate(_TimeBtnBounds)
        End If
    End Sub

    ''' <summary>
    ''' Opens the picker or the time menu for the button pressed in OnMouseDown, wherever the mouse
    ''' is released.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        If Me.DesignMode Then Exit Sub
        ' Does nothing unless one of the inner boxes is the active control.
        If Me.ActiveControl Is Nothing Then Exit Sub

        If _DateBtnClic And Not TextBox1.ReadOnly Then
            _DateBtnClic = False
            Me.Invalidate(_DateBtnBounds)
            f_Ouvrir_calendrier()
        ElseIf _TimeBtnClic And Not TextBox2.ReadOnly Then
            _TimeBtnClic = False
            Me.Invalidate(_TimeBtnBounds)
            f_Ouvrir_Menu_Contextuel_Heures()
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        If Not TextBox1.ReadOnly AndAlso _DateBtnBounds.Contains(e.X, e.Y) AndAlso _BoxDataType <> eDateTimeBoxDataType.Time Then
            Me.Cursor = Cursors.Hand
        ElseIf Not TextBox2.ReadOnly AndAlso _TimeBtnBounds.Contains(e.X, e.Y) AndAlso _BoxDataType <> eDateTimeBoxDataType.Date Then
            Me.Cursor = Cursors.Hand
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub

#End Region

#Region "TextBoxes"

    ''' <summary>
    ''' Re-raises KeyDown first so a host can set Handled and suppress the built-in keys: Escape
    ''' restores the stored value, Enter commits and moves on, Ctrl+A selects all.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        RaiseEvent KeyDown(Me, e)
        If e.Handled Then Exit Sub

        Select Case e.KeyValue
            Case Keys.Escape
                ' Escape discards typing by redisplaying the stored date, or nothing when empty.
                TextBox1.Text = If(_BoxDate.Date = INTERNAL_NULLDATE, "", _BoxDate.ToString(_BoxDateFormat))
                TextBox1.SelectionLength = 0
                e.Handled = True
            Case Keys.Enter
                ' Enter commits without the min/max check, then moves to the next control; on
                ' failure focus stays in the box.
                If f_Valider_Saisie(True) Then
                    Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Else
                    TextBox1.Focus()
                End If
                e.Handled = True
            Case Keys.A
                If e.Control Then
                    TextBox1.SelectAll()
                    e.Handled = True
                End If
        End Select
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        RaiseEvent KeyDown(Me, e)
        If e.Handled Then Exit Sub

        Select Case e.KeyValue
            Case Keys.Escape
                ' In Time mode the time is restored even when the date part is the null date.
                TextBox2.Text = If(_BoxDate.Date = INTERNAL_NULLDATE And _BoxDataType <> eDateTimeBoxDataType.Time, "", _BoxDate.ToString(_BoxTimeFormat))
                TextBox2.SelectionLength = 0
                e.Handled = True
            Case Keys.Enter
                If f_Valider_Saisie(True) Then
                    Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Else
                    TextBox2.Focus()
                End If
                e.Handled = True
            Case Keys.A
                If e.Control Then
                    TextBox2.SelectAll()
                    e.Handled = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Lets through only digits, the culture date separator and control keys; a separator longer
    ''' than one character can never match a single typed char.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsDigit(e.KeyChar) Then
        ElseIf CStr(e.KeyChar) = _DateTimeInfo.DateSeparator Then
        ElseIf Char.IsControl(e.KeyChar) Then
        Else
            e.Handled = True
        End If
        If Not e.Handled Then
            RaiseEvent KeyPress(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Accepts exactly the characters that f_Valider_Saisie_Heure understands: digits, ":" and
    ''' "h"/"H".
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        If Char.IsDigit(e.KeyChar) Then
        ElseIf e.KeyChar = ":"c Then
        ElseIf e.KeyChar = "h"c Then
        ElseIf e.KeyChar = "H"c Then
        ElseIf Char.IsControl(e.KeyChar) Then
        Else
            e.Handled = True
        End If
        If Not e.Handled Then
            RaiseEvent KeyPress(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Up and Down are swallowed and not forwarded; other key releases are re-raised as the
    ''' control's KeyUp.
    ''' </summary>
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        Select Case e.KeyValue
            Case Keys.Up, Keys.Down
                e.Handled = True
            Case Else
                RaiseEvent KeyUp(Me, e)
        End Select
    End Sub

    Private Sub TextBox2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyUp
        Select Case e.KeyValue
            Case Keys.Up, Keys.Down
                e.Handled = True
            Case Else
                RaiseEvent KeyUp(Me, e)
        End Select
    End Sub

    ''' <summary>
    ''' A read-only box passes focus to the next control; errors, such as a missing parent form, are
    ''' ignored.
    ''' </summary>
    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.GotFocus
        If TextBox1.ReadOnly Then
            Try
                Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Me.ParentForm.ActiveControl.Focus()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Besides the read-only case, a DateTime box with no date skips its time box and moves to the
    ''' next control.
    ''' </summary>
    Private Sub TextBox2_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox2.GotFocus
        If TextBox2.ReadOnly Then
            Try
                Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Me.ParentForm.ActiveControl.Focus()
            Catch ex As Exception
            End Try
        ElseIf _BoxDataType = eDateTimeBoxDataType.DateTime AndAlso _BoxDate.Date = INTERNAL_NULLDATE Then
            'passer au control suivant dans le cas de DateTime où il n'y a pas de date 
            Me.ParentForm.SelectNextControl(Me, True, True, True, True)
            Me.ParentForm.ActiveControl.Focus()

        End If
    End Sub

    ''' <summary>
    ''' Validation between the two halves is internal; only leaving the whole control raises
    ''' Validating and ValidatingValue and applies min/max.
    ''' </summary>
    Private Sub TextBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        Dim myValue As Object = Nothing
        ' During Validating, ActiveControl is already the box being entered, so True means focus
        ' is moving to the time box.
        Dim bSaut_Minmax As Boolean = (Me.ActiveControl Is TextBox2)
        If f_Valider_Saisie(bSaut_Minmax, myValue) Then
            If Not bSaut_Minmax Then
                ' A host can cancel through Validating; ValidatingValue runs only if it did not,
                ' and receives the parsed value.
                RaiseEvent Validating(sender, e)
                If Not e.Cancel Then
                    Dim myEventArgs As New VSCancelEventArgs(e.Cancel, myValue)
                    RaiseEvent ValidatingValue(Me, myEventArgs)
                    e.Cancel = myEventArgs.Cancel
                End If
            End If
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub TextBox2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox2.Validating
        Dim myValue As Object = Nothing
        Dim bSaut_Minmax As Boolean = (Me.ActiveControl Is TextBox1)
        If f_Valider_Saisie(bSaut_Minmax, myValue) Then
            If Not bSaut_Minmax Then
                RaiseEvent Validating(sender, e)
                If Not e.Cancel Then
                    Dim myEventArgs As New VSCancelEventArgs(e.Cancel, myValue)
                    RaiseEvent ValidatingValue(Me, myEventArgs)
                    e.Cancel = myEventArgs.Cancel
                End If
            End If
        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Raised as the control's Validated only when focus leaves for outside, not when moving to the
    ''' time box; a control using this one as Controle_Reference reacts here.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        If Me.ActiveControl IsNot TextBox2 Then
            RaiseEvent Validated(Me, e)
        End If
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        If Me.ActiveControl IsNot TextBox1 Then
            RaiseEvent Validated(Me, e)
        End If
    End Sub

#End Region

#Region "Menu Contextuel"
    ''' <summary>
    ''' Selects the current entry, then moves the selection up to three entries further so the
    ''' following times scroll into view; the exact-match entry is painted light green.
    ''' </summary>
    Private Sub cms_Heure_Opened(ByVal sender As Object, ByVal e As EventArgs) Handles cms_Heure.Opened
        If _Current_cms_Item IsNot Nothing Then
            _Current_cms_Item.Select()
            If _Nb_Items_After_Current > 0 Then
                ' Typed 09:10 with two following entries gives two Down presses; five following
                ' entries still give only three.
                For i As Integer = 1 To Math.Min(3, _Nb_Items_After_Current)
                    System.Windows.Forms.SendKeys.SendWait("{DOWN}")
                Next
                System.Windows.Forms.SendKeys.Flush()
            End If
        End If


        If _Green_cms_Item IsNot Nothing Then
            _Green_cms_Item.BackColor = Color.LightGreen
        End If

        ' Switches the renderer to normal highlighting once the initial selection is done.
        DirectCast(cms_Heure.Renderer, cms_Renderer).cms_Ouvert = True
    End Sub

    ''' <summary>
    ''' The items are built on each opening, so Plages, Creneau or reference changes show the next
    ''' time the menu opens.
    ''' </summary>
    Private Sub cms_Heure_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cms_Heure.Opening
        MenuContextuel_Heure_Construire(sender, e)
    End Sub

    ''' <summary>
    ''' Scrolls an overflowing menu by one entry per wheel notch: selects the first or last visible
    ''' entry and sends Up or Down past it, stopping at the first or last item.
    ''' </summary>
    Private Sub contextMenuStrip_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cms_Heure.MouseWheel
        Dim m_cms As ContextMenuStrip = CType(sender, ContextMenuStrip)
        If m_cms IsNot Nothing Then
            If m_cms.Items.Count < 3 Then
                'on n'agit que si il y a plus de 2 items dans l'affichage ouvert
                Exit Sub
            End If
            'veut-on monter ou descendre ?
            Dim bWheelUp As Boolean = (e.Delta > 0)
            'récupérer les items en high et en low du DisplayRectangle
            Dim topItem As ToolStripItem = m_cms.GetItemAt(m_cms.DisplayRectangle.Left, m_cms.DisplayRectangle.Top + m_cms.Padding.Top)
            Dim bottomItem As ToolStripItem = m_cms.GetItemAt(m_cms.DisplayRectangle.Left, m_cms.DisplayRectangle.Bottom - m_cms.Padding.Bottom - 1)
            ' Gives the menu keyboard focus so the sent arrow keys reach it.
            m_cms.Select()
            If bWheelUp Then
                'sélectionner l'item en haut
                If topItem IsNot _First_cms_Item Then
                    ' Selecting the top visible entry and pressing Up moves to the one above,
                    ' which scrolls the menu.
                    topItem.Select()
                    System.Windows.Forms.SendKeys.SendWait("{UP}")
                    System.Windows.Forms.SendKeys.Flush()
                End If
            Else
                'sélectionner l'item en bas
                If _Last_cms_Item IsNot bottomItem Then
                    bottomItem.Select()
                    System.Windows.Forms.SendKeys.SendWait("{DOWN}")
                    System.Windows.Forms.SendKeys.Flush()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Menu renderer with two rules: light-green items always fill with their own colour, and a
    ''' selected item fills white while cms_Ouvert is false.
    ''' </summary>
    Public Class cms_Renderer
        Inherits ToolStripProfessionalRenderer
        Sub New()
            Me.cms_Ouvert = False
        End Sub
        Private _cms_Ouvert As Boolean
        Public Property cms_Ouvert() As Boolean
            Get
                Return _cms_Ouvert
            End Get
            Set(ByVal value As Boolean)
                _cms_Ouvert = value
            End Set
        End Property

        Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As ToolStripItemRenderEventArgs)
            Dim myColor As Color

            ' Checked first so the exact-match entry stays green even when selected.
            If e.Item.BackColor = Color.LightGreen Then
                myColor = e.Item.BackColor
            ElseIf _cms_Ouvert OrElse Not e.Item.Selected Then
                MyBase.OnRenderMenuItemBackground(e)
                Exit Sub
            Else
                myColor = Color.White
            End If

            Dim rc As New Rectangle(Point.Empty, e.Item.Size)
            Using MyBrush As New SolidBrush(myColor)
                e.Graphics.FillRectangle(MyBrush, rc)
            End Using
        End Sub

    End Class
#End Region

#Region "Binding"

    ''' <summary>
    ''' Data-to-control conversion: DBNull and strings that are not dates become INTERNAL_NULLDATE,
    ''' date strings become Dates, and other values pass through.
    ''' </summary>
    Private Sub OnBindingFormat(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)
        If IsDBNull(cevent.Value) Then
            cevent.Value = INTERNAL_NULLDATE
        ElseIf TypeOf cevent.Value Is String Then
            If Not IsDate(cevent.Value) Then
                cevent.Value = INTERNAL_NULLDATE
            Else
                cevent.Value = CDate(cevent.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Control-to-data conversion: the null marker becomes DBNull; for string members the value is
    ''' written with f_Format_Date_ISO.
    ''' </summary>
    Private Sub OnBindingParse(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)
        If cevent.Value = INTERNAL_NULLDATE Then
            cevent.Value = DBNull.Value
        ElseIf cevent.DesiredType Is GetType(String) Then
            cevent.Value = f_Format_Date_ISO(CDate(cevent.Value))
        End If
    End Sub

#End Region

End Class
