' Builds a labelled combo box: a caption painted on the left, an inner ComboBox1 placed by code,
' and up to two optional image buttons before and after it that raise LeftButtonClick and
' RightButtonClick. Layout is redone in every OnPaint in a fixed order (scale factors, lazy icon
' loading, combo position, caption, button bounds, buttons), because the caption and button
' positions are derived from ComboBox1's Left and Right. The mouse handlers hit-test against the
' button bounds stored by the last paint, and the popup helpers turn those same bounds into screen
' positions. A hashtable maps each list item to a key for SelectKey and SelectedKey. The
' data-binding helpers attach handlers that turn database nulls into -1 or an empty string and cut
' text to MaxLength.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Most visible properties only store a value and call Invalidate; BoxLeft, BoxWidth, fonts and
''' button settings are applied in the next OnPaint, so reading ComboBox1.Left or the button bounds
''' right after a setter still gives the old layout.
''' </summary>
Public Class VSComboBox

    Public Sub New()
        MyBase.New()

        ' ComboBox1 has to exist before InitializeProperties runs, because the BoxBackColor and
        ' BoxForeColor setters it calls write straight to ComboBox1 while the control is not
        ' read-only.
        Me.InitializeComponent()

        Me.InitializeProperties()

    End Sub

    Private Sub InitializeProperties()
        ' ResizeRedraw is needed because the inner combo, the caption and the buttons are all laid
        ' out inside OnPaint; double buffering keeps the caption and buttons from flickering while
        ' they are redrawn.
        Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        _ColorMan = New VSColorManager
        ' The caption font is a snapshot of Font at construction; later changes to Font reach
        ' ComboBox1 on the next paint, but the caption changes only when LabelFont is set.
        _LabelFont = Me.Font
        _LabelAlignment = StringAlignment.Near
        ' The shared StringFormat keeps the caption on one line, centred vertically and trimmed
        ' with an ellipsis when too wide; its horizontal alignment is filled in from
        ' LabelAlignment on every f_DrawLabel call.
        _LabelFormat = New StringFormat
        _LabelFormat.LineAlignment = StringAlignment.Center
        _LabelFormat.Trimming = StringTrimming.EllipsisCharacter
        _LabelFormat.FormatFlags = StringFormatFlags.NoWrap
        _LineColor = SystemColors.Window
        ' The read-only colours go into the fields directly, so they touch ComboBox1 only once
        ' ReadOnly is set to True.
        _BoxRoBackColor = Color.LemonChiffon
        _BoxRoForeColor = Color.Black
        ' The normal colours go through the properties so they reach ComboBox1 at once, as
        ' _ReadOnly is still False here.
        BoxBackColor = SystemColors.Window
        BoxForeColor = SystemColors.WindowText
    End Sub

    ''' <summary>
    ''' The left button sits between the caption and the box, the right one after the box. A
    ''' hidden button gets empty bounds, so it never takes a click.
    ''' </summary>
    Private Sub f_SetButtonsBounds()
        ' Both rectangles are derived from ComboBox1's current Left and Right, so this must run
        ' after f_DrawComboBox has placed the combo; OnPaint keeps that order.
        _LbtnBounds = Rectangle.Empty
        _RbtnBounds = Rectangle.Empty
        If _LbtnVisible Then
            _LbtnBounds.Size = f_Get_ButtonSize(_LbtnImage)
            ' The left button ends one pixel before the combo and is centred vertically with
            ' integer division: with Height 21 and no image the size is 19 by 19, Y is (21 - 19) \
            ' 2 = 1 and X is ComboBox1.Left - 20.
            _LbtnBounds.Location = New Point(ComboBox1.Left - _LbtnBounds.Width - 1, (Me.Height - _LbtnBounds.Height) \ 2)
        End If
        If _RbtnVisible Then
            _RbtnBounds.Size = f_Get_ButtonSize(_RbtnImage)
            ' A three-pixel gap follows the combo; f_DrawComboBox reserves this button's width
            ' plus the same 3 pixels on the right.
            _RbtnBounds.Location = New Point(ComboBox1.Right + 3, (Me.Height - _RbtnBounds.Height) \ 2)
        End If
    End Sub

    Private Function f_Get_ButtonSize(ByVal p_Image As Image) As Size
        ' Without an image the button is a square two pixels shorter than the control, for example
        ' 19 by 19 in a 21-pixel control. With an image it takes the image's pixel size times the
        ' current scale factors, so a 16 by 16 image at factors of 1.25 becomes 20 by 20.
        If p_Image Is Nothing Then Return New Size(Me.Height - 2, Me.Height - 2)
        Return New Size(CInt(p_Image.Width * _XScaleFactor), CInt(p_Image.Height * _YScaleFactor))
    End Function

    ' Variables
    Private _ColorMan As VSColorManager
    ''' <summary>
    ''' A value of -1 means no fixed left edge: f_DrawComboBox then right-aligns the combo against
    ''' the right button or the control's edge. Other values are in unscaled units and are
    ''' multiplied by _XScaleFactor.
    ''' </summary>
    Private _BoxLeft As Integer = -1

    ''' <summary>
    ''' Unscaled width of the combo; f_DrawComboBox multiplies it by _XScaleFactor and may shrink it
    ''' to fit when BoxLeft is set.
    ''' </summary>
    Private _BoxWidth As Integer = 100
    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment
    Private _LabelFormat As StringFormat
    Private _LabelUnderline As Boolean = True
    Private _LabelFont As Font
    Private _LineColor As Color

    Protected _ImageList As ImageList
    ''' <summary>
    ''' Every button property setter and each image list handle recreation clear this flag, so the
    ''' next OnPaint runs f_LoadIcons again; f_LoadIcons sets it back once both buttons are handled.
    ''' </summary>
    Private _ImageLoaded As Boolean = False
    Private _LbtnImage As Image
    Private _RbtnImage As Image
    Private _LbtnVisible As Boolean = False
    Private _RbtnVisible As Boolean = False
    Private _LbtnEnabled As Boolean = True
    Private _RbtnEnabled As Boolean = True
    Private _LbtnBounds As Rectangle
    Private _RbtnBounds As Rectangle
    ''' <summary>
    ''' Press flags set by OnMouseDown and cleared by OnMouseUp, which then raises the matching
    ''' click event; while set, f_DrawButtons paints the pushed highlight behind the image. At most
    ''' one is True, since OnMouseDown sets them in an If/ElseIf.
    ''' </summary>
    Private _LbtnClic As Boolean = False
    Private _RbtnClic As Boolean = False

    ' OriginalSelectedIndex
    Private _OriginalSelectedIndex As Integer = 0

    ' BoxBackColor
    Private _BoxBackColor As Color

    ' BoxForeColor
    Private _BoxForeColor As Color

    ' BoxRoBackColor
    Private _BoxRoBackColor As Color

    ' BoxRoForeColor
    Private _BoxRoForeColor As Color

    ' ReadOnly
    Private _ReadOnly As Boolean = False

    ' DropDownAutoSize
    Private _DropDownAutoSize As Boolean = False

    ' MaxLength
    Private _MaxLength As Integer = Short.MaxValue

    ' BindData
    Private _BindData As Binding

    ' KeysCollection
    Protected _ColKey As New Hashtable

    ' ScaleFactor
    Private _XScaleFactor As Single = 1
    ''' <summary>
    ''' Both factors are recomputed from the parent form by f_Init_ScaleFactor at the start of each
    ''' paint and in SetNewWidth, and stay 1 until then.
    ''' </summary>
    Private _YScaleFactor As Single = 1

#Region "Propriétés"
    ''' <summary>
    ''' The getter returns Nothing in three cases: no key table, a selected item without a mapping,
    ''' or an exception during lookup, such as the ArgumentNullException a Hashtable throws when
    ''' nothing is selected and SelectedItem is Nothing.
    ''' </summary>
    <Browsable(False)> _
    <DefaultValue("")> _
    Public Property SelectedKey() As Object
        Get
            If Not _ColKey Is Nothing Then
                Try
                    If _ColKey.ContainsKey(ComboBox1.SelectedItem) Then
                        Return _ColKey(ComboBox1.SelectedItem)
                    Else
                        Return Nothing
                    End If
                Catch
                    Return Nothing
                End Try
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal Value As Object)
            ' The setter goes through SelectKey and drops its result, so assigning an unknown key
            ' selects the first item instead.
            Me.SelectKey(Value)
        End Set
    End Property
    ' Collection des clefs
    Public ReadOnly Property Keys() As Hashtable
        Get
            ' The live table is returned, so entries added here skip AddKey's duplicate checks and
            ' do not appear in the list. Because _ColKey is Protected it can also be Nothing,
            ' which is why each key method checks it first and AddKey recreates it.
            Return _ColKey
        End Get
    End Property

    ' Fonction Calculer_PopUp_Location
    Public Function f_Calculer_PopUp_Location(ByVal FormSize As Size, ByVal BtnBounds As Rectangle) As Point
        ' The button rectangle is converted to screen coordinates and the working area of the
        ' monitor holding it is used, so areas taken by taskbars and docked bars are excluded.
        Dim BtnRect As Rectangle = Me.RectangleToScreen(BtnBounds)
        Dim WorkingArea As Rectangle = Screen.FromRectangle(BtnRect).WorkingArea
        Dim PopUpLoc As Point

        ' Left du controle
        If BtnRect.Left + FormSize.Width > WorkingArea.Right Then
            ' A popup that would pass the right edge is pulled left until it touches it: with a
            ' working area ending at 1920, a button at 1800 and a 300-wide form, X becomes 1620
            ' instead of 1800.
            PopUpLoc.X = WorkingArea.Right - FormSize.Width
        Else
            PopUpLoc.X = BtnRect.Left
        End If

        ' Top du controle
        If BtnRect.Top + FormSize.Height > WorkingArea.Bottom Then
            ' The same rule holds vertically; otherwise the popup's top-left corner lines up with
            ' the button's top-left corner, so it covers the button rather than opening below it.
            PopUpLoc.Y = WorkingArea.Bottom - FormSize.Height
        Else
            PopUpLoc.Y = BtnRect.Top
        End If

        f_Calculer_PopUp_Location = PopUpLoc

    End Function


#End Region

#Region "Wrapper"
    ' DropDownAutoSize


    <Category("Comportement"), DefaultValue(False), Description("Indique si la liste déroulante se redimensionne automatiquement pour s'ajuster à son contenu.")> _
    Public Property DropDownAutoSize() As Boolean
        Get
            ' Read only when the list opens, in ComboBox1_DropDown, to choose between measuring
            ' the items and keeping a minimum width.
            Return _DropDownAutoSize
        End Get
        Set(ByVal Value As Boolean)
            _DropDownAutoSize = Value
        End Set
    End Property

    <Category("Comportement"), DefaultValue(False), Description("Hauteur de la liste déroulante.")> _
    Public Property DropDownHeight() As Integer
        Get
            Return ComboBox1.DropDownHeight
        End Get
        Set(ByVal Value As Integer)
            ComboBox1.DropDownHeight = Value
        End Set
    End Property

    <Category("Comportement"), DefaultValue(False), Description("Largeur de la liste déroulante.")> _
    Public Property DropDownWidth() As Integer
        Get
            Return ComboBox1.DropDownWidth
        End Get
        Set(ByVal Value As Integer)
            ComboBox1.DropDownWidth = Value
        End Set
    End Property

    <Category("Comportement"), DefaultValue(False), Description("Style de la liste déroulante.")> _
    Public Property DropDownStyle() As ComboBoxStyle
        Get
            Return ComboBox1.DropDownStyle
        End Get
        Set(ByVal Value As ComboBoxStyle)
            ComboBox1.DropDownStyle = Value
        End Set
    End Property

    <Browsable(False), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
            Public ReadOnly Property SelectedDisplayMember() As Object

        Get
            If DataSource Is Nothing Then Return Nothing
            If DisplayMember.Length = 0 Then Return Nothing
            ' DataSource must be a DataTable and an item must be selected; the row is taken at the
            ' combo's SelectedIndex, so the index and the table row position have to match.
            Return CType(Me.DataSource, DataTable).Rows(Me.ComboBox1.SelectedIndex)(Me.DisplayMember)
        End Get

    End Property

    <Browsable(False), _
    Bindable(True)> _
    Public ReadOnly Property SelectedValueMember() As Object

        Get
            If DataSource Is Nothing Then Return Nothing
            If ValueMember.Length = 0 Then Return Nothing
            ' Same lookup as SelectedDisplayMember, reading the ValueMember column of that row
            ' instead.
            Return CType(Me.DataSource, DataTable).Rows(Me.ComboBox1.SelectedIndex)(Me.ValueMember)
        End Get

    End Property

    <DefaultValue(GetType(Object), Nothing), _
    Bindable(True), _
    Browsable(False)> _
    Public Property SelectedValue() As Object
        Get
            Return Me.ComboBox1.SelectedValue
        End Get
        Set(ByVal Value As Object)
            Me.ComboBox1.SelectedValue = Value
        End Set
    End Property

    <Browsable(False), _
    DefaultValueAttribute(-1)> _
    Public Property SelectedIndex() As Integer
        Get
            Return Me.ComboBox1.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            Me.ComboBox1.SelectedIndex = Value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SelectedItem() As Object
        Get
            Return Me.ComboBox1.SelectedItem
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Items() As ComboBox.ObjectCollection
        Get
            Return Me.ComboBox1.Items
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property OriginalSelectedIndex() As Integer
        Get
            ' Index captured in ComboBox1_GotFocus each time the inner combo gets focus, so
            ' callers can compare it with SelectedIndex to see whether the selection changed
            ' during this visit; it stays 0 until the first focus.
            Return _OriginalSelectedIndex
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
    Public Property SelectionStart() As Integer
        Get
            Return Me.ComboBox1.SelectionStart
        End Get
        Set(ByVal Value As Integer)
            Me.ComboBox1.SelectionStart = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
    Public Property SelectionLength() As Integer
        Get
            Return Me.ComboBox1.SelectionLength
        End Get
        Set(ByVal Value As Integer)
            Me.ComboBox1.SelectionLength = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
    Public Property SelectedText() As String
        Get
            Return Me.ComboBox1.SelectedText
        End Get

        Set(ByVal Value As String)
            Me.ComboBox1.SelectedText = Value
        End Set
    End Property

#End Region

#Region "Properties"


    ' Label Text
    <Category("Libellé"), _
    Description("Texte du libellé devant la boite de saisie de la valeur."), _
    Localizable(True), _
    DefaultValue("")> _
       Public Property LabelText() As String
        Get
            Return Me._LabelText
        End Get
        Set(ByVal Value As String)
            Me._LabelText = Value
            ' The caption is painted by f_DrawLabel, so a repaint is needed for new text to
            ' appear.
            Me.Invalidate()
        End Set
    End Property

    ' Label Alignment
    <Category("Libellé"), _
    Description("Alignement horizontal du libellé."), _
    DefaultValue(GetType(StringAlignment), "Near")> _
       Public Property LabelAlignment() As StringAlignment
        Get
            Return Me._LabelAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            Me._LabelAlignment = Value
            Me.Invalidate()
        End Set
    End Property

    ' Police du libellé
    <Category("Libellé"), Description("Fonte du libellé."), DefaultValue("")> _
    Public Property LabelFont() As Font
        Get
            Return _LabelFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            _LabelFont = Value
            Me.Invalidate()
        End Set
    End Property

    ' Texte de la boite de saisie
    <Category("Box"), Description("Obtient ou définit la propriété 'Text' du combo."), DefaultValue(""), Bindable(True)> _
    Public Property BoxText() As String
        Get
            Return Me.ComboBox1.Text
        End Get
        Set(ByVal Value As String)
            ' BindData_Text binds to this property, so its format and parse handlers decide what
            ' text reaches ComboBox1 and what goes back to the source.
            Me.ComboBox1.Text = Value
        End Set
    End Property


    'BoxBackColor
    <Category("Couleurs"), Description("Indique la couleur d'arrière-plan de la boite de saisie."), DefaultValue(GetType(Color), "Window")> _
    Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal Value As Color)
            ' The colour is always remembered but applied only while the control is editable; the
            ' ReadOnly setter swaps between this pair and the read-only pair.
            _BoxBackColor = Value
            If _ReadOnly = False Then
                ComboBox1.BackColor = Value
            End If
        End Set
    End Property

    'BoxForeColor
    <Category("Couleurs"), Description("Indique la couleur du texte de la valeur dans la boite de saisie."), DefaultValue(GetType(Color), "WindowText")> _
    Public Property BoxForeColor() As Color
        Get
            Return _BoxForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxForeColor = Value
            If _ReadOnly = False Then
                ComboBox1.ForeColor = Value
            End If
        End Set
    End Property

    'BoxRoBackColor
    <Category("Couleurs"), Description("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule."), DefaultValue(GetType(Color), "LemonChiffon")> _
    Public Property BoxRoBackColor() As Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal Value As Color)
            ' Stored always, but pushed to ComboBox1 only while the control is read-only,
            ' mirroring BoxBackColor.
            _BoxRoBackColor = Value
            If _ReadOnly Then
                ComboBox1.BackColor = Value
            End If
        End Set
    End Property

    'BoxRoForeColor
    <Category("Couleurs"), Description("Indique la couleur du texte de la valeur dans la boite de saisie lorsque le controle est en lecture seule."), DefaultValue(GetType(Color), "Black")> _
    Public Property BoxRoForeColor() As Color
        Get
            Return _BoxRoForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoForeColor = Value
            If _ReadOnly Then
                ComboBox1.ForeColor = Value
            End If
        End Set
    End Property

    ' BoxLeft
    <Category("Box"), DefaultValue(-1), Description("Position gauche de la partie 'boite' du controle.")> _
    Public Property BoxLeft() As Integer
        Get
            Return Me._BoxLeft
        End Get
        Set(ByVal Value As Integer)
            ' The new left edge takes effect in f_DrawComboBox on the next paint; -1 switches back
            ' to right alignment.
            Me._BoxLeft = Value
            Me.Invalidate()
        End Set
    End Property

    ' BoxWidth
    <Category("Box"), Localizable(True), DefaultValue(100), Description("Largeur de la partie 'combo' du controle.")> _
    Public Property BoxWidth() As Integer
        Get
            Return Me._BoxWidth
        End Get
        Set(ByVal Value As Integer)
            ' Applied on repaint as well; the value is scaled by _XScaleFactor and, with a fixed
            ' BoxLeft, may be cut down so the box and right button fit.
            Me._BoxWidth = Value
            Me.Invalidate()
        End Set
    End Property

    'MaxLength
    <Category("Box"), Description("Longueur maximale du texte saisi."), DefaultValue(32767)> _
    Public Property MaxLength() As Integer
        Get
            Return _MaxLength
        End Get
        Set(ByVal Value As Integer)
            ' The limit is not passed on to ComboBox1, so typing is not limited; only
            ' OnBindingParse_String reads it when text goes back to a bound source.
            _MaxLength = Value
        End Set
    End Property

    'ReadOnly
    <Category("Box"), Description("indique si le combobox est en lecture seule."), DefaultValue(False)> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Read-only works by disabling the whole control, which also greys the caption in
            ' f_DrawLabel and draws both buttons disabled; removing the Selectable style keeps the
            ' control itself from taking focus.
            _ReadOnly = Value
            Me.Enabled = Not (Value)
            Me.SetStyle(ControlStyles.Selectable, Not (Value))
            ' The colours swap to the matching stored pair, so switching back restores whatever
            ' BoxBackColor and BoxForeColor were last set to.
            If Value Then
                ComboBox1.BackColor = _BoxRoBackColor
                ComboBox1.ForeColor = _BoxRoForeColor
            Else
                ComboBox1.BackColor = _BoxBackColor
                ComboBox1.ForeColor = _BoxForeColor
            End If
        End Set
    End Property

    'LineColor
    <Category("Couleurs"), Description("Indique la couleur de la ligne sous le libellé."), DefaultValue(GetType(Color), "Window")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As Color)
            ' Used by f_DrawLabel for the underline along the bottom row under the caption when
            ' LabelUnderLine is True.
            _LineColor = Value
            Me.Invalidate()
        End Set
    End Property

    'LabelUnderLine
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

    ' Propriété native du combobox
    <Category("Box"), DefaultValue(8), Description("Le nombre maximal d'entrées à afficher dans la liste déroulante.")> _
    Public Property MaxDropDownItems() As Integer
        Get
            Return Me.ComboBox1.MaxDropDownItems
        End Get
        Set(ByVal Value As Integer)
            Me.ComboBox1.MaxDropDownItems = Value
        End Set
    End Property

    ' Propriétés ajoutées
    ' ImageItemVisible
    <Category("Box"), Description("Indique si une image doit être dessinée devant chaque élément."), DefaultValue(False)> _
    Public Property ImageItemVisible() As Boolean
        Get
            Return Me.ComboBox1.ImageItemVisible
        End Get
        Set(ByVal Value As Boolean)
            Me.ComboBox1.ImageItemVisible = Value
            Me.Invalidate()
        End Set
    End Property
    ' Item0Text
    <Category("Box"), Localizable(True), DefaultValue(""), Description("Indique le texte forcé de l'élément dont ValueMember='0'.")> _
    Public Property Item0Text() As String
        Get
            Return Me.ComboBox1.Item0Text
        End Get
        Set(ByVal Value As String)
            Me.ComboBox1.Item0Text = Value
        End Set
    End Property
    ' Item0ForeColor
    <Category("Box"), DefaultValue(""), Description("Indique la couleur du texte de l'élément dont ValueMember='0'.")> _
    Public Property Item0ForeColor() As Color
        Get
            Return Me.ComboBox1.Item0ForeColor
        End Get
        Set(ByVal Value As Color)
            Me.ComboBox1.Item0ForeColor = Value
        End Set
    End Property
    ' ImageList
    <Category("Box"), Description("Le contrôle ImageList associé.")> _
    Public Property ImageList() As ImageList
        Get
            Return Me._ImageList
        End Get
        Set(ByVal Value As ImageList)
            ' The handler is unhooked from the previous list before replacing it, so that list no
            ' longer calls into this control or holds a reference to it through the event.
            If Not Me._ImageList Is Nothing Then
                RemoveHandler _ImageList.RecreateHandle, AddressOf OnImageListHandleRecreated
            End If
            Me._ImageList = Value
            Me.ComboBox1.ImageList = Value
            If Not _ImageList Is Nothing Then
                ' Recreating the list's handle clears _ImageLoaded and repaints, through
                ' OnImageListHandleRecreated.
                AddHandler _ImageList.RecreateHandle, AddressOf OnImageListHandleRecreated
            End If
            Me.Invalidate()
        End Set
    End Property

    'LbtnImage
    <Category("Boutons"), DefaultValue(GetType(Image), "nothing"), Description("Image du bouton gauche.")> _
    Public Property LbtnImage() As Image
        Get
            Return _LbtnImage
        End Get
        Set(ByVal Value As Image)
            ' Resetting _ImageLoaded makes the next paint run f_LoadIcons, which keeps a supplied
            ' image while the button is visible and fills only a Nothing image with the default
            ' resource icon.
            _LbtnImage = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    'RbtnImage
    <Category("Boutons"), DefaultValue(GetType(Image), "nothing"), Description("Image du bouton droit.")> _
    Public Property RbtnImage() As Image
        Get
            Return _RbtnImage
        End Get
        Set(ByVal Value As Image)
            _RbtnImage = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    'bLbtnVisible
    <Category("Boutons"), DefaultValue(False), Description("Indique si le bouton gauche doit etre visible.")> _
    Public Property LbtnButtonVisible() As Boolean
        Get
            Return _LbtnVisible
        End Get
        Set(ByVal Value As Boolean)
            ' Hiding a button makes f_LoadIcons set its image to Nothing on the next paint, so a
            ' custom LbtnImage is lost and showing the button again brings back the default icon
            ' unless the image is assigned again.
            _LbtnVisible = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    'bRbtnVisible
    <Category("Boutons"), DefaultValue(False), Description("Indique si le bouton droit doit etre visible.")> _
    Public Property RbtnButtonVisible() As Boolean
        Get
            Return _RbtnVisible
        End Get
        Set(ByVal Value As Boolean)
            ' Same as LbtnButtonVisible for the right button: hiding it drops its image at the
            ' next paint.
            _RbtnVisible = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    'bLbtnEnabled
    <Category("Boutons"), DefaultValue(True), Description("Indique si le bouton gauche doit etre Enabled.")> _
    Public Property LbtnButtonEnabled() As Boolean
        Get
            Return _LbtnEnabled
        End Get
        Set(ByVal Value As Boolean)
            ' The enabled flag is read at paint time by f_DrawButtons and on mouse events by
            ' OnMouseDown and OnMouseMove; a disabled button ignores presses.
            _LbtnEnabled = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property


    'bRbtnEnabled
    <Category("Boutons"), DefaultValue(True), Description("Indique si le bouton droit doit etre Enabled.")> _
    Public Property RbtnButtonEnabled() As Boolean
        Get
            Return _RbtnEnabled
        End Get
        Set(ByVal Value As Boolean)
            _RbtnEnabled = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    ' Propriété native du combobox
    <Category("Données"), DefaultValue(GetType(Object), Nothing), Description("La source de données que le controle utilisera pour charger la liste déroulante."), TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design")> _
    Public Property DataSource() As Object
        Get
            Return Me.ComboBox1.DataSource
        End Get
        Set(ByVal Value As Object)
            Me.ComboBox1.DataSource = Value
        End Set
    End Property

    ' Propriété native du combobox
    <Category("Données"), DefaultValue(""), Description("La colonne que le controle affichera dans la liste déroulante."), Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", GetType(Drawing.Design.UITypeEditor))> _
    Public Property DisplayMember() As String
        Get
            Return Me.ComboBox1.DisplayMember
        End Get
        Set(ByVal Value As String)
            Me.ComboBox1.DisplayMember = Value
        End Set
    End Property

    ' Propriété native du combobox
    <Category("Données"), DefaultValue(""), Description("La colonne que le controle utilisera pour lier la liste déroulante avec le contexte de données du formulaire."), Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", GetType(Drawing.Design.UITypeEditor))> _
    Public Property ValueMember() As String
        Get
            Return Me.ComboBox1.ValueMember
        End Get
        Set(ByVal Value As String)
            Me.ComboBox1.ValueMember = Value
        End Set
    End Property

#End Region

#Region "Methodes"
    ' Fonction PUBLIQUE BindData
    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)

        ' Binds this control's SelectedValue to DataMember of the source; the Format handler turns
        ' a DBNull into -1 when the binding asks for an Int32. _BindData keeps only the binding
        ' made by the latest call of either helper.
        Me._BindData = New Binding("SelectedValue", DataSource, DataMember)
        Me.DataBindings.Add(Me._BindData)

        AddHandler _BindData.Format, AddressOf OnBindingFormat

    End Sub

    ' Fonction PUBLIQUE BindData_Text
    Public Sub BindData_Text(ByVal DataSource As Object, ByVal DataMember As String)
        ' Binds the combo's text instead of its selected value: DBNull shows as an empty string,
        ' and text written back to the source is cut to MaxLength by OnBindingParse_String.
        Me._BindData = New Binding("BoxText", DataSource, DataMember)
        Me.DataBindings.Add(Me._BindData)

        AddHandler _BindData.Format, AddressOf OnBindingFormat_String
        AddHandler _BindData.Parse, AddressOf OnBindingParse_String

    End Sub


    ' Fonction PUBLIQUE Get_LeftPopUp_Location
    Public Function Get_LeftPopUp_Location(ByVal FormSize As Size) As Point

        ' The bounds are those stored by the last paint; before the first paint, or while the left
        ' button is hidden, they are empty at the client origin, so the popup is anchored at the
        ' control's top-left corner.
        Return f_Calculer_PopUp_Location(FormSize, _LbtnBounds)

    End Function

    ' Fonction PUBLIQUE Get_RightPopUp_Location
    Public Function Get_RightPopUp_Location(ByVal FormSize As Size) As Point

        ' Same as the left version, anchored on the right button's last painted bounds.
        Return f_Calculer_PopUp_Location(FormSize, _RbtnBounds)

    End Function

    ' PUBLIC GetIndexOf
    Public Function GetIndexOf(ByVal Item As String) As Integer
        ' Linear search that starts at -1 and returns the first index whose item, converted with
        ' CStr, equals Item; with duplicates the lowest index wins.
        GetIndexOf = -1
        Dim cptr As Integer
        For cptr = 0 To (ComboBox1.Items.Count - 1)
            If CStr(ComboBox1.Items.Item(cptr)) = Item Then
                GetIndexOf = cptr
                Exit Function
            End If
        Next
    End Function
    ' KEY FUNCTIONS
    ' Effacer le contenu de la liste
    Public Sub ClearKeys()
        ' The list and the key table are cleared together so no key keeps pointing at an item that
        ' is gone.
        ComboBox1.Items.Clear()
        If _ColKey IsNot Nothing Then
            _ColKey.Clear()
        End If
    End Sub
    ''' <summary>
    ''' The item is always added to the list, but the mapping is stored only when neither the item
    ''' nor the key is already in the table, which keeps keys one-to-one. For example, adding item B
    ''' with key 1 after item A with key 1 puts B in the list without a key, and SelectedKey then
    ''' returns Nothing for it. The return value is the index reported by Items.Add.
    ''' </summary>
    Public Overridable Function AddKey(ByVal Item As Object, ByVal Key As Object) As Integer
        If _ColKey Is Nothing Then
            _ColKey = New Hashtable
        End If

        Dim myIndex As Integer

        myIndex = ComboBox1.Items.Add(Item)
        If Not _ColKey.ContainsKey(Item) And Not _ColKey.ContainsValue(Key) Then
            _ColKey.Add(Item, Key)
        End If

        AddKey = myIndex

    End Function

    ''' <summary>
    ''' Key is ByRef: when it is not in the table, the first item is selected and that item's key,
    ''' or Nothing if it has none, is written back into the caller's variable. It returns True only
    ''' for a key found in the table; with an empty list or no table it returns False and changes
    ''' neither the selection nor Key.
    ''' </summary>
    Public Function SelectKey(ByRef Key As Object) As Boolean

        If ComboBox1.Items.Count > 0 AndAlso Not _ColKey Is Nothing Then
            If _ColKey.ContainsValue(Key) Then
                Dim DE As IDictionaryEnumerator
                ' A reverse lookup: the table is enumerated and the first entry whose value Equals
                ' Key gives the item to select; entries added through AddKey have distinct keys.
                DE = _ColKey.GetEnumerator
                While DE.MoveNext
                    If DE.Value.Equals(Key) Then
                        ' Changing SelectedItem raises SelectedIndexChanged when the index
                        ' actually changes, and its handler moves focus to the next control, so
                        ' selecting by code can move focus too.
                        ComboBox1.SelectedItem = DE.Key
                        Exit While
                    End If
                End While
                SelectKey = True
            Else
                ' SELECT FIRST ITEM IF SOMETHING WRONG
                SelectFirstItem()
                ' RETURN NEW KEY
                Key = SelectedKey
                SelectKey = False
            End If
        Else
            SelectKey = False
        End If
    End Function

    ' Sélectionner un élement par sa valeur
    Public Function SelectValue(ByVal Value As Object) As Boolean
        ' Exceptions from the inner SelectedValue setter are caught and the first item is selected
        ' instead.
        Try
            Me.SelectedValue = Value
        Catch
            SelectFirstItem()
        End Try
        ' A value that leaves no selected value also falls back to the first item. The result is
        ' True only when the final SelectedValue equals Value, so a fallback returns False unless
        ' the first item's value happens to equal it.
        If SelectedValue Is Nothing Then SelectFirstItem()
        Return Object.Equals(SelectedValue, Value)
    End Function

    ' Sélectionner le premier élement
    Public Sub SelectFirstItem()
        Try
            ' On an empty list, index 0 throws ArgumentOutOfRangeException; the handler then
            ' clears the selection with -1.
            ComboBox1.SelectedIndex = 0
        Catch
            ComboBox1.SelectedIndex = -1
        End Try
    End Sub

    ' Changer la largeur du contrôle
    Public Sub SetNewWidth(ByVal p_Width As Integer)

        ' Scale factors are refreshed first so the width follows the form's current scaling: in
        ' Font mode with dimensions of 7 by 15, a width of 200 becomes CInt(200 * 7 / 6) = 233.
        f_Init_ScaleFactor()

        Me.Width = CInt(p_Width * _XScaleFactor)

    End Sub

#End Region

#Region "Events"

    ' Evènement Mybase
    Public Event LeftButtonClick As EventHandler
    Public Event RightButtonClick As EventHandler
    Public Event SelectedIndexChanged As EventHandler
    ''' <summary>
    ''' These Shadows events hide the base Validating, Validated and GotFocus so subscribers receive
    ''' the inner combo's events with this control as sender; handlers attached through a base-typed
    ''' reference still get the base events.
    ''' </summary>
    Public Shadows Event Validating As CancelEventHandler
    Public Shadows Event Validated As EventHandler
    Public Shadows Event GotFocus As EventHandler

    Private Sub ComboBox1_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.GotFocus
        ' The index is recorded before the event is raised, so a GotFocus handler already sees the
        ' new OriginalSelectedIndex.
        _OriginalSelectedIndex = Me.ComboBox1.SelectedIndex
        ' SEND OUTSIDE
        RaiseEvent GotFocus(Me, e)
    End Sub
    Private Sub ComboBox1_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles ComboBox1.Validating
        RaiseEvent Validating(Me, e)
    End Sub
    Private Sub ComboBox1_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox1.Validated
        RaiseEvent Validated(Me, e)
    End Sub
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Focus au prochain contrôle
        Try
            ' Each selection change, including ones made by code, moves focus to the next tab stop
            ' on the parent form, searching forward into nested controls and wrapping. The empty
            ' Catch covers the cases of no parent form or no active control.
            Me.ParentForm.SelectNextControl(Me, True, True, True, True)
            Me.ParentForm.ActiveControl.Focus()
        Catch

        End Try

        ' Exposition de l'event vers l'extérieur
        RaiseEvent SelectedIndexChanged(Me, e)

    End Sub
    Private Sub ComboBox1_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.DropDown
        ' When auto-sizing is off the width is only ever raised: a DropDownWidth of 80 on a
        ' 120-pixel combo becomes 120, while a setting of 200 is kept.
        If _DropDownAutoSize = False Then
            ' Set the dropdown width so the dropdown can't be narrower than the ComboBox itself
            ComboBox1.DropDownWidth = Math.Max(ComboBox1.DropDownWidth, ComboBox1.Width)
        Else

            ' Récupération d'un objet Graphics
            Dim g As Graphics = ComboBox1.CreateGraphics()

            Dim l_Items As IEnumerator = ComboBox1.Items.GetEnumerator()
            ' The widest item is found by measuring each item's ToString text with the combo's
            ' font.
            Dim l_MaxWidth As Single = 0.0F
            Dim l_ItemWidth As Single = 0.0F
            Try
                While l_Items.MoveNext
                    ' Récupérer le width courant
                    l_ItemWidth = g.MeasureString(l_Items.Current.ToString(), ComboBox1.Font).Width
                    ' Si c'est le plus grand width
                    If l_MaxWidth < l_ItemWidth Then
                        ' Enregistrer la dernière valeur
                        l_MaxWidth = l_ItemWidth
                    End If
                End While
                ' Ajuster la zone de dessin
                ComboBox1.DropDownWidth = CInt(l_MaxWidth) + 5
                ' On top of the five pixels of padding, 22 more are added when the item count
                ' exceeds MaxDropDownItems so a vertical scrollbar has room: a widest text of
                ' 143.6 with 10 items and a limit of 8 gives 144 + 5 + 22 = 171. This branch
                ' applies no minimum of the combo's own width.
                If Me.ComboBox1.Items.Count > Me.ComboBox1.MaxDropDownItems Then
                    ComboBox1.DropDownWidth += 22
                End If

            Catch
            Finally
                ' The Graphics is disposed even when measuring fails; the empty Catch leaves
                ' DropDownWidth at whatever it had reached.
                g.Dispose()
            End Try
        End If

    End Sub

#End Region

#Region "Codes"
    'Private Methods  -----------------------------------------------
    ' Procedure Private OnImageListHandleRecreated
    Private Sub OnImageListHandleRecreated(ByVal sender As Object, ByVal e As EventArgs)
        ' After the image list recreates its handle, the button images are reloaded and redrawn on
        ' the next paint.
        _ImageLoaded = False
        Me.Invalidate()
    End Sub
    ' Procedure Private f_Init_ScaleFactor
    Private Sub f_Init_ScaleFactor()
        ' Each factor is the form's current autoscale dimension divided by a fixed baseline: 6 by
        ' 13 in Font mode, 96 by 96 in Dpi mode. A form at 120 dpi in Dpi mode gives 1.25 for
        ' both; no parent form, empty dimensions or any other mode gives 1.
        If Me.ParentForm Is Nothing OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
            _XScaleFactor = 1
            _YScaleFactor = 1
        ElseIf Me.ParentForm.AutoScaleMode = AutoScaleMode.Font Then
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 6.0F
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 13.0F
        ElseIf Me.ParentForm.AutoScaleMode = AutoScaleMode.Dpi Then
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 96.0F
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 96.0F
        Else
            _XScaleFactor = 1
            _YScaleFactor = 1
        End If
    End Sub
    ' Procedure Private f_LoadIcons
    Private Sub f_LoadIcons()
        ' One ResourceManager is created lazily and shared by both buttons. A visible button keeps
        ' its own image and gets a default from the assembly's resources only when it has none; a
        ' hidden button's image is cleared. If a resource is not found the image stays Nothing and
        ' f_DrawButtons draws a plain black frame instead.
        Dim RM As Resources.ResourceManager = Nothing

        ' Left Button
        If _LbtnVisible Then
            If _LbtnImage Is Nothing Then
                RM = New Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                ' The left default is stored as an Icon and converted to a Bitmap, whereas the
                ' right default is read as an Image directly.
                Dim myIcon As Icon = CType(RM.GetObject("LeftButtonIcon"), Icon)
                If myIcon Is Nothing Then
                    _LbtnImage = Nothing
                Else
                    _LbtnImage = myIcon.ToBitmap
                End If
            End If
        Else
            _LbtnImage = Nothing
        End If

        ' Right Button
        If _RbtnVisible Then
            If _RbtnImage Is Nothing Then
                If RM Is Nothing Then
                    RM = New Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                End If
                _RbtnImage = CType(RM.GetObject("picker"), Image)
            End If
        Else
            _RbtnImage = Nothing
        End If

        ' Set only after both buttons are handled, so loading happens once per reset of the flag
        ' rather than on every paint.
        _ImageLoaded = True
    End Sub
    ' Procedure Private DrawComboBox
    Private Sub f_DrawComboBox()
        ' Positions are scaled, while the -1 test below uses the unscaled _BoxLeft. With Width
        ' 300, BoxLeft 100, BoxWidth 250 and a 19-pixel right button (22 with its gap), the combo
        ' gets Left 100 and Width Min(250, 178) = 178; with BoxLeft -1 it gets Left 300 - 250 - 22
        ' = 28 and Width 250.
        Dim BoxLeft As Integer = CInt(_BoxLeft * _XScaleFactor)
        Dim BoxWidth As Integer = CInt(_BoxWidth * _XScaleFactor)
        Dim RbtnWidth As Integer

        ' The right button's width comes from the bounds stored by the previous paint, since
        ' OnPaint calls f_SetButtonsBounds after this method; before any bounds exist it counts as
        ' 0.
        If _RbtnVisible Then
            RbtnWidth = _RbtnBounds.Width + 3
        Else
            RbtnWidth = 0
        End If

        With ComboBox1
            .Font = Me.Font
            .Top = 0
            If _BoxLeft > -1 Then
                .Left = BoxLeft
                .Width = Math.Min(BoxWidth, Me.Width - BoxLeft - RbtnWidth)
            Else
                .Left = Me.Width - BoxWidth - RbtnWidth
                .Width = BoxWidth
            End If
        End With

    End Sub
    ' Procedure Private DrawLabel
    Private Sub f_DrawLabel(ByVal g As Graphics)
        Dim myBrush As SolidBrush
        Dim LabelBounds As New Rectangle
        ' A disabled control, which includes a read-only one, paints its caption in GrayText.
        If Me.Enabled = True Then
            myBrush = New SolidBrush(Me.ForeColor)
        Else
            myBrush = New SolidBrush(SystemColors.GrayText)
        End If

        LabelBounds.X = 0
        LabelBounds.Y = 0

        ' The caption stops at the combo's left edge, minus the left button and a three-pixel gap
        ' when that button shows: combo Left 120 with a 19-pixel button gives a caption width of
        ' 98.
        If _LbtnVisible Then
            LabelBounds.Width = Me.ComboBox1.Left - _LbtnBounds.Width - 3
        Else
            LabelBounds.Width = Me.ComboBox1.Left
        End If

        LabelBounds.Height = Me.Height
        _LabelFormat.Alignment = _LabelAlignment

        ' Label Text
        g.DrawString(_LabelText, _LabelFont, myBrush, LabelBounds, _LabelFormat)

        ' Dispose MyBrush
        myBrush.Dispose()

        ' The underline runs along the last pixel row of the control from x = 0 to the caption
        ' area's width, so it spans that area rather than the measured text.
        If _LabelUnderline Then
            ' Determine the Label's upper left and bottom right points.
            Dim point1 As New Point(0, Me.Height - 1)
            Dim point2 As New Point(LabelBounds.Width, Me.Height - 1)
            Using myPen As New Pen(_LineColor)

                ' Draw line to screen.
                g.DrawLine(myPen, point1, point2)

            End Using
        End If
    End Sub

    ''' <summary>
    ''' A visible button without an image is drawn as a black outline. Otherwise the pushed
    ''' highlight is drawn first so the image sits on top, and the image is drawn normally only when
    ''' both the button and the control are enabled, else through the colour manager's disabled
    ''' rendering against the control's BackColor.
    ''' </summary>
    Private Sub f_DrawButtons(ByVal g As Graphics)
        Dim myPen As Pen

        ' Left Button
        If _LbtnVisible Then
            If _LbtnImage Is Nothing Then
                ' Draw a rectangle
                myPen = New Pen(Color.Black, 1.0F)
                g.DrawRectangle(myPen, _LbtnBounds)
                myPen.Dispose()
            Else
                If _LbtnClic Then _ColorMan.DrawButtonHighlight(g, _LbtnBounds, False, VSColorManager.HighlightMode.Pushed)

                If _LbtnEnabled AndAlso Me.Enabled Then
                    g.DrawImage(_LbtnImage, _LbtnBounds)
                Else
                    _ColorMan.DrawImageDisabled(g, _LbtnImage, _LbtnBounds, Me.BackColor)
                End If
            End If
        End If

        ' Right Button
        If _RbtnVisible Then
            If _RbtnImage Is Nothing Then
                ' Draw a rectangle
                myPen = New Pen(Color.Black, 1.0F)
                g.DrawRectangle(myPen, _RbtnBounds)
                myPen.Dispose()
            Else
                If _RbtnClic Then _ColorMan.DrawButtonHighlight(g, _RbtnBounds, False, VSColorManager.HighlightMode.Pushed)

                If _RbtnEnabled AndAlso Me.Enabled Then
                    g.DrawImage(_RbtnImage, _RbtnBounds)
                Else
                    _ColorMan.DrawImageDisabled(g, _RbtnImage, _RbtnBounds, Me.BackColor)
                End If
            End If
        End If

    End Sub

    ' Procedure Private OnPaint
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        ' The order matters: scale factors feed icon sizing and combo placement, the combo must be
        ' placed before the caption width and button bounds are derived from its edges, and the
        ' buttons are drawn only after their bounds are refreshed.
        f_Init_ScaleFactor()

        ' Load Icones
        If Not (_ImageLoaded) Then Me.f_LoadIcons()

        ' Synchronisation entre le height du combo et du control
        ComboBox1.Height = Me.Height

        ' Draw ComboBox
        Me.f_DrawComboBox()

        ' Draw Label
        Me.f_DrawLabel(pe.Graphics)

        ' Set Buttons Bounds
        Me.f_SetButtonsBounds()

        ' Draw Buttons
        Me.f_DrawButtons(pe.Graphics)
        ' The base call comes last, so Paint event handlers draw over the caption and buttons.
        MyBase.OnPaint(pe)

    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Layout happens only in OnPaint, so a resize must trigger a repaint to move the combo and
        ' buttons.
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        ' Clicks are ignored in the designer. Hit-testing uses the last painted bounds: a hidden
        ' button has empty bounds and cannot be hit, a disabled one is skipped, and only the
        ' pressed button's rectangle is invalidated to show its pushed state.
        If Not Me.DesignMode Then
            ' Cliquer 
            If _LbtnBounds.Contains(e.X, e.Y) AndAlso _LbtnEnabled Then
                _LbtnClic = True
                Me.Invalidate(_LbtnBounds)
            ElseIf _RbtnBounds.Contains(e.X, e.Y) AndAlso _RbtnEnabled Then
                _RbtnClic = True
                Me.Invalidate(_RbtnBounds)
            End If
        End If

    End Sub
    ' Procedure Private OnMouseUp
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        If Not Me.DesignMode Then
            ' Cliquer 
            If _LbtnClic Then
                _LbtnClic = False
                Me.Invalidate(_LbtnBounds)
                RaiseEvent LeftButtonClick(Me, New EventArgs)
            ElseIf _RbtnClic Then
                _RbtnClic = False
                Me.Invalidate(_RbtnBounds)
                RaiseEvent RightButtonClick(Me, New EventArgs)
            End If
        End If
    End Sub
    ' Procedure Private OnMouseMove
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)

        ' Only the left button turns the cursor into a hand; the right button keeps the default
        ' cursor even when enabled.
        If _LbtnVisible AndAlso _LbtnEnabled AndAlso _LbtnBounds.Contains(e.X, e.Y) Then
            Me.Cursor = Cursors.Hand
        Else
            Me.Cursor = Cursors.Default
        End If

    End Sub

    Private Sub OnBindingFormat(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        ' Set the value of the display parameter for all null values
        If cevent.DesiredType IsNot GetType(System.Int32) Then Exit Sub
        ' A DBNull becomes -1 only when the binding asks for an Int32; values for any other target
        ' type pass through unchanged.
        If IsDBNull(cevent.Value) Then
            cevent.Value = -1
        End If

    End Sub

    ' Binding de format
    Private Sub OnBindingFormat_String(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        ' Set the value of the display parameter for all null values
        If IsDBNull(cevent.Value) Then
            ' A DBNull from the source is shown as an empty string, so BoxText never receives
            ' DBNull.
            cevent.Value = ""
        End If

    End Sub

    ' Binding de parse
    Private Sub OnBindingParse_String(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        ' Set the value of the display parameter for all null values
        If cevent.Value.ToString.Length > _MaxLength Then
            ' Text longer than MaxLength is cut before it reaches the source: with MaxLength 5,
            ' abcdefgh is stored as abcde.
            cevent.Value = cevent.Value.ToString.Substring(0, _MaxLength)
        End If

    End Sub
#End Region

End Class
