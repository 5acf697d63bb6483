' Provides a WinForms button that can draw a drop-down arrow and open its ContextMenuStrip, act as
' a radio button among sibling instances, and bind its Pressed flag to data, plus two drawable box
' models. SplitButtonType feeds f_Agencer_Controle, which sets the _showSplit and _showScroll
' flags. Those flags decide whether each mouse, key, focus and paint handler runs custom logic or
' defers to the base Button. OnPaint stores dropDownRectangle, which the mouse handlers and the
' menu-closing handler later hit-test. VSBaseBox paints a filled, bordered rectangle, and
' VS5LabelsBaseBox paints it and then stacks up to five text lines inside it; Clone builds a new
' instance and fills it through Copy.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

#Region "VSSplitButton"
Public Class VSSplitButton
    Inherits System.Windows.Forms.Button

#Region "Declarations"
    ''' <summary>
    ''' Visual state used by OnPaint when the split is shown; its initial value 0 is not a defined
    ''' PushButtonState, so OnPaint maps it to Normal.
    ''' </summary>
    Private _state As VisualStyles.PushButtonState

    Private Declare Function CreateRoundRectRgn Lib "Gdi32.dll" (ByVal nLeftRect As Integer, ByVal nTopRect As Integer, ByVal nRightRect As Integer, ByVal nBottomRect As Integer, ByVal nWidthEllipse As Integer, ByVal nHeightEllipse As Integer) As IntPtr
    Private Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean

    ''' <summary>
    ''' Width in pixels of the arrow area at the right edge; GetPreferredSize also adds it to the
    ''' width.
    ''' </summary>
    Private Const PushButtonWidth As Integer = 14
    ''' <summary>
    ''' Inset applied on every side of the arrow and content rectangles; with a 3D border width of 2
    ''' it is 4.
    ''' </summary>
    Private Shared ReadOnly BorderSize As Integer = SystemInformation.Border3DSize.Width * 2
    ''' <summary>
    ''' Set when a click on the arrow closes the open menu; the next ShowContextMenuStrip call
    ''' consumes it and returns, so that same click does not reopen the menu.
    ''' </summary>
    Private skipNextOpen As Boolean = False
    ''' <summary>
    ''' Recomputed on every split paint; it stays empty until the first paint, so hit-tests made
    ''' before then never match.
    ''' </summary>
    Private dropDownRectangle As Rectangle = New Rectangle
    ''' <summary>
    ''' Written only by f_Agencer_Controle; it switches focus, key, hover and paint handling to the
    ''' custom path.
    ''' </summary>
    Private _showSplit As Boolean = False
    Private showSplitOnlyOnFocus As Boolean = False
    Private _Pressed As Boolean = False
    Private _Radio As Boolean = False
    Protected _BindData As Binding
    Private _typeOfSplitButton As eSplitButtonType
    ''' <summary>
    ''' True for ScrollButton and SplitButton; it routes OnMouseDown and OnMouseUp to the custom
    ''' path.
    ''' </summary>
    Private _showScroll As Boolean
#End Region

#Region "Constructeur"

    ''' <summary>
    ''' AutoSize makes the layout use GetPreferredSize, and assigning the type through the property
    ''' runs f_Agencer_Controle, so split and scroll both start on.
    ''' </summary>
    Public Sub New()
        Me.AutoSize = True
        SplitButtonType = eSplitButtonType.SplitButton

    End Sub
#End Region

#Region "Propriétés"
    <Category("Appearance"), Description("Spécifie le comportement et l'apparence du controle"), DefaultValue(False)> _
    Public Property SplitButtonType() As eSplitButtonType
        Get
            Return _typeOfSplitButton
        End Get
        Set(ByVal value As eSplitButtonType)
            _typeOfSplitButton = value
            ' Runs even when the value is unchanged, so the flags are always recomputed and the
            ' control repaints.
            f_Agencer_Controle()
        End Set
    End Property
    ''' <summary>
    ''' Dévoile si le control affiche des scrolls
    ''' </summary>
    Public ReadOnly Property ScrollVisible() As Boolean
        Get
            ' Reflects _showScroll, which only f_Agencer_Controle sets.
            Return Me._showScroll
        End Get
    End Property

    ''' <summary>
    ''' Spécifie si le btn devient radio, càd se transforme dans 'enfoncé'ou 'relâché'
    ''' et que son état 'enfoncé' soit exclusif aux autres btn-radio
    ''' </summary>
    <Category("Appearance"), Description("Indique que le bouton doit se comporter comme un bouton radio (enfoncé/relaché)"), DefaultValue(False)> _
    Public Property Radio() As [Boolean]
        Get
            Return _Radio
        End Get
        Set(ByVal value As [Boolean])
            ' Changing this neither releases sibling buttons nor alters Pressed.
            _Radio = value
        End Set
    End Property

    ''' <summary>
    ''' Indique si le btn est enfoncé ou relaché
    ''' OS opére si seulement si le btn est radio.<seealso cref="Radio"/>
    ''' </summary>
    <Category("Appearance"), Description("Indique que le bouton est dans l'état 'Enfoncé'"), DefaultValue(False), Bindable(True)> _
    Public Property Pressed() As [Boolean]
        Get
            Return _Pressed
        End Get
        Set(ByVal value As [Boolean])
            ' Only pressing a radio button releases its siblings; each sibling is released through
            ' this same setter with False, so the release does not cascade further.
            If value = True AndAlso _Radio = True Then
                Me.f_Relacher_Autres_Boutons()
            End If
            _Pressed = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Habilite le control à se voir dote d'un accesoire permattant d'afficher
    ''' une liste de menus 
    ''' </summary>
    <Category("Appearance"), Description("Indique que la flêche d'ouverture de la liste est visible"), DefaultValue(False)> _
    Public ReadOnly Property ShowSplit() As [Boolean]
        Get
            Return _showSplit
        End Get
    End Property

    ''' <summary>
    ''' spécifie si la presence de la flêche pour ouvrir la liste est liée au focus
    ''' </summary>
    <Category("Appearance"), Description("indique que la flêche ne sera visible que lorsque le bouton aura le focus"), DefaultValue(False)> _
    Public Property ShowSplitOnlyFocus() As [Boolean]
        Get
            Return showSplitOnlyOnFocus
        End Get
        Set(ByVal value As [Boolean])
            ' Skips the repaint when the value does not change.
            If showSplitOnlyOnFocus <> value Then
                showSplitOnlyOnFocus = value
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' setter/getter du changement de view des states
    ''' </summary>
    <Category("Appearance"), Description("Obtient ou définit l'état actuel du bouton (change pendant un clic de souris"), DefaultValue(False)> _
    Private Property State() As VisualStyles.PushButtonState
        Get
            Return _state
        End Get
        Set(ByVal value As VisualStyles.PushButtonState)
            ' Invalidates only on a real change, so handlers can assign State on every event
            ' without extra repaints.
            If Not _state.Equals(value) Then
                _state = value
                Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "Fonctions"

    ''' <summary>
    ''' fais en sorte que le control garde la bonne forme
    ''' </summary>
    Public Overrides Function GetPreferredSize(ByVal proposedSize As Size) As Size
        Dim size As Size = MyBase.GetPreferredSize(proposedSize)
        ' Example: if the text measures 80 px, PushButtonWidth 14 gives 94; if the base width is
        ' under 94 and BorderSize is 4, the width grows by 14 + 8 = 22. The height is never
        ' changed.
        If _showSplit AndAlso Not String.IsNullOrEmpty(Text) Then
            If TextRenderer.MeasureText([Text], Font).Width + PushButtonWidth > size.Width Then
                Return size + New Size(PushButtonWidth + BorderSize * 2, 0)
            End If
        End If
        Return size


    End Function

    ''' <summary>
    ''' lier le btn à un object quelconque
    ''' </summary>
    ''' <param name="DataSource">le masque de liaison avec les données</param>
    ''' <param name="DataMember">label du lien data</param>
    Public Overridable Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        ' The binding targets Pressed; Format turns source values into a Boolean, and Parse writes
        ' "1" or "0" back when the source expects a string.
        Me._BindData = New Binding("Pressed", DataSource, DataMember)
        Me.DataBindings.Add(_BindData)
        AddHandler _BindData.Format, New System.Windows.Forms.ConvertEventHandler(AddressOf OnBindingFormat)
        AddHandler _BindData.Parse, New System.Windows.Forms.ConvertEventHandler(AddressOf OnBindingParse)
    End Sub

    ''' <summary>
    ''' spécifie si la clé entrée est une clé entrée
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' Claiming Down as an input key lets it reach OnKeyDown to open the menu instead of being
        ' used for focus navigation.
        If keyData.Equals(Keys.Down) AndAlso _showSplit Then Return True
        Return MyBase.IsInputKey(keyData)
    End Function

    ''' <summary>
    ''' en cas de recption du focus
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        ' With the split shown, the base handler is not called; focus marks the button Default
        ' unless it is Pressed or Disabled.
        If _showSplit Then
            ' Si le bouton contient le focus alors il doit apparaitre default
            If Not State.Equals(VisualStyles.PushButtonState.Pressed) AndAlso Not State.Equals(VisualStyles.PushButtonState.Disabled) Then
                State = VisualStyles.PushButtonState.[Default]
            End If
        Else
            MyBase.OnGotFocus(e)
        End If
    End Sub

    ''' <summary>
    ''' en cas d'enfoncage de touche
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal kevent As KeyEventArgs)
        ' Down opens the menu, and Space without modifiers shows the pressed look; the base
        ' handler runs afterwards in every case, so normal keyboard clicking still happens.
        If _showSplit Then
            If kevent.KeyCode.Equals(Keys.Down) Then
                ShowContextMenuStrip()
            ElseIf kevent.KeyCode.Equals(Keys.Space) AndAlso kevent.Modifiers = Keys.None Then
                State = VisualStyles.PushButtonState.Pressed
            End If
        End If
        MyBase.OnKeyDown(kevent)
    End Sub

    ''' <summary>
    ''' en cas d'Up de Touche
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal kevent As KeyEventArgs)
        ' Space release restores Normal only while no mouse button is held, so a mouse press in
        ' progress keeps its look; this runs whether or not the split is shown.
        If kevent.KeyCode.Equals(Keys.Space) AndAlso Control.MouseButtons = System.Windows.Forms.MouseButtons.None Then
            State = VisualStyles.PushButtonState.Normal
        End If

        MyBase.OnKeyUp(kevent)
    End Sub

    ''' <summary>
    ''' es-que le bouton a perdu son focus
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        If _showSplit Then
            ' Si le bouton perd le  focus alors il doit apparaitre normal
            If Not State.Equals(VisualStyles.PushButtonState.Pressed) AndAlso Not State.Equals(VisualStyles.PushButtonState.Disabled) Then
                State = VisualStyles.PushButtonState.Normal
            End If
        Else
            MyBase.OnLostFocus(e)
        End If
    End Sub

    ''' <summary>
    ''' en cas d'enfoncage du bouton
    ''' permet de définir s'il sagit d'un split bouton ou non
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

        ' si controle btn-radio,  tous les autres btn-radio sont relaches
        If Me._Radio = True Then
            ' Only single clicks change radio state. If another radio sibling exists this button
            ' becomes pressed; a lone radio button toggles instead. Example: with radio siblings A
            ' and B, clicking A releases B and presses A. Parent must not be Nothing.
            If e.Clicks = 1 Then
                If Me.f_Relacher_Autres_Boutons = True Then
                    Me._Pressed = True
                Else
                    Me._Pressed = Not Me._Pressed
                End If
            End If
        End If
        ' SimpleButton defers to the base. SplitButton opens the menu only when the press lands in
        ' the arrow area, and a press elsewhere does nothing here. ScrollButton opens the menu on
        ' any press.
        If Not _showScroll Then
            MyBase.OnMouseDown(e)
        ElseIf _typeOfSplitButton = eSplitButtonType.SplitButton Then
            If dropDownRectangle.Contains(e.Location) Then
                ShowContextMenuStrip()
            End If
        ElseIf _typeOfSplitButton = eSplitButtonType.ScrollButton Then
            ShowContextMenuStrip()
        Else
            State = VisualStyles.PushButtonState.Pressed
        End If
        ' _Pressed was written directly above without Invalidate, so this repaint is what shows
        ' the radio change on the custom path.
        If _showScroll Then
            Me.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' en cas d'ecntre de la souris
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        ' Hovering marks the button Hot unless it is Pressed or Disabled.
        If _showSplit Then
            ' Si le bouton contient tu verra la sourie dessus t'est marqué en hot
            If Not State.Equals(VisualStyles.PushButtonState.Pressed) AndAlso Not State.Equals(VisualStyles.PushButtonState.Disabled) Then
                State = VisualStyles.PushButtonState.Hot
            End If
        Else

            MyBase.OnMouseEnter(e)
        End If
    End Sub

    ''' <summary>
    ''' en cas de sorti de la sourie
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        If _showSplit Then
            ' Il est n'est plus hot puisque il antre en relection
            If Not State.Equals(VisualStyles.PushButtonState.Pressed) AndAlso Not State.Equals(VisualStyles.PushButtonState.Disabled) Then

                ' On leaving, a focused button returns to Default and an unfocused one to Normal.
                If Focused Then
                    State = VisualStyles.PushButtonState.[Default]
                Else
                    State = VisualStyles.PushButtonState.Normal
                End If
            End If
        Else
            MyBase.OnMouseLeave(e)
        End If
    End Sub

    ''' <summary>
    ''' lorsque l'on relache le bouton de la sourie
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
        ' SimpleButton defers to the base. Otherwise nothing happens while the menu is open. When
        ' no menu is showing, the draw state is reset and Click is raised by hand. For
        ' SplitButton, Click is raised only when the cursor is still over the button and the
        ' release point is outside the arrow.
        If _showScroll = False Then
            MyBase.OnMouseUp(mevent)
        ElseIf ContextMenuStrip Is Nothing OrElse Me.ContextMenuStrip.Visible = False Then
            SetButtonDrawState()
            If Me._typeOfSplitButton = eSplitButtonType.SplitButton Then
                ' Bounds is in parent coordinates, so the cursor is converted through Parent;
                ' mevent.Location and dropDownRectangle are both client coordinates.
                If Bounds.Contains(Parent.PointToClient(Cursor.Position)) AndAlso Not dropDownRectangle.Contains(mevent.Location) Then
                    OnClick(New EventArgs())
                End If
            Else
                OnClick(New EventArgs())
            End If
        End If
    End Sub

    ''' <summary>
    ''' en cas de preparation frontale de la valeur
    ''' </summary>
    Private Sub OnBindingFormat(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' DBNull becomes False. "true" and "false" are matched without regard to case. Any other
        ' string goes through Val, where nonzero means True: "1" and "2.5" give True, "0" and
        ' "abc" give False. Non-string values pass through unchanged.
        If IsDBNull(cevent.Value) Then
            cevent.Value = False
        ElseIf TypeOf cevent.Value Is String Then
            Dim svalue As String = CStr(cevent.Value)
            If svalue.ToLower = "false" Then
                cevent.Value = False
            ElseIf svalue.ToLower = "true" Then
                cevent.Value = True
            Else
                cevent.Value = Val(cevent.Value) <> 0
            End If

        End If
    End Sub

    ''' <summary>
    ''' en cas de transformage de la valeur en vue présentation
    ''' </summary>
    Private Sub OnBindingParse(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If cevent.DesiredType Is GetType(String) Then
            ' Writing "1" or "0" matches the Val branch of OnBindingFormat, so a string source
            ' round-trips. Other target types pass through unchanged.
            cevent.Value = IIf(CBool(cevent.Value), "1", "0")
        End If
    End Sub

    ''' <summary>
    ''' vire la touche de tous les autres btn-radio de la page
    ''' </summary>
    Private Function f_Relacher_Autres_Boutons() As Boolean
        ' Scans only the direct children of Parent, not nested containers. It returns True when at
        ' least one other radio VSSplitButton exists, even if that button was already released.
        Dim isfind As Boolean = False
        For Each ctl As Control In Parent.Controls
            If TypeOf (ctl) Is VSSplitButton AndAlso Not ctl Is Me Then
                Dim xSplitButton As VSSplitButton = CType(ctl, VSSplitButton)
                If xSplitButton.Radio Then
                    xSplitButton.Pressed = False
                    isfind = True
                End If
            End If
        Next
        Return isfind

    End Function

    ''' <summary>
    ''' A split button draws itself: the button in its State, the arrow in the right-hand
    ''' PushButtonWidth part that opens the menu, then the image and the text in the rest.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        ' Without the split the base paints. The arrow rectangle is rebuilt here on every paint
        ' because the mouse handlers and ContextMenuStrip_Closing hit-test it.
        If Not _showSplit Then
            MyBase.OnPaint(pevent)
            Return
        End If
        Dim g As Graphics = pevent.Graphics
        ' Example: a 100x30 client area with BorderSize 4 gives an arrow rectangle at X 100-14-4 =
        ' 82, Y 4, 14 wide and 30-8 = 22 high.
        dropDownRectangle = New Rectangle(ClientRectangle.Right - PushButtonWidth - BorderSize, BorderSize, PushButtonWidth, ClientRectangle.Height - BorderSize * 2)
        ButtonRenderer.DrawButton(g, ClientRectangle, If(State = 0, VisualStyles.PushButtonState.Normal, State))
        ' Draws the one-pixel separator along the arrow area's left edge.
        g.DrawLine(SystemPens.ButtonShadow, dropDownRectangle.Left, dropDownRectangle.Top, dropDownRectangle.Left, dropDownRectangle.Bottom - 1)
        PaintArrow(g, dropDownRectangle)
        ' The content area runs from the border to the separator: with the numbers above it is X
        ' 4, Y 4, 78 wide and 22 high. The image and the text both use it, and the text is drawn
        ' over the image.
        Dim rectContenu As New Rectangle(BorderSize, BorderSize, dropDownRectangle.Left - BorderSize, dropDownRectangle.Height)
        If Not Image Is Nothing Then g.DrawImage(Image, ComputeImageRectangle(rectContenu))
        TextRenderer.DrawText(g, Text, Font, rectContenu, ForeColor)
    End Sub

    ''' <summary>
    ''' imprime et agence la flêche 
    ''' </summary>
    Private Sub PaintArrow(ByVal g As Graphics, ByVal dropDownRect As Rectangle)
        ' The division is floating-point and Convert.ToInt32 rounds. Example: left 82, width 14,
        ' top 4, height 22 gives a center of (89, 15); 14 Mod 2 is 0, so X stays 89. The arrow
        ' points are (87,14), (92,14) and (89,17).
        Dim middle As New Point(Convert.ToInt32(dropDownRect.Left + dropDownRect.Width / 2), Convert.ToInt32(dropDownRect.Top + dropDownRect.Height / 2))
        middle.X += dropDownRect.Width Mod 2

        Dim arrow As Point() = New Point() {New Point(middle.X - 2, middle.Y - 1), New Point(middle.X + 3, middle.Y - 1), New Point(middle.X, middle.Y + 2)}
        g.FillPolygon(SystemBrushes.ControlText, arrow)
    End Sub

    ''' <summary>
    ''' lorsque l'on click sur la flêche
    ''' </summary>
    Private Sub ShowContextMenuStrip()
        ' Consumes the flag set by ContextMenuStrip_Closing, so the mouse-down of the click that
        ' closed the menu does not reopen it.
        If skipNextOpen Then
            ' We were called because we're closing the context menu strip
            ' when clicking the drop down button.
            skipNextOpen = False
            Return
        End If
        State = VisualStyles.PushButtonState.Pressed
        If Not ContextMenuStrip Is Nothing Then
            ' The Closing handler is attached on each opening and detached when the menu closes,
            ' so handlers do not pile up. The menu opens at the button's bottom-left corner.
            AddHandler ContextMenuStrip.Closing, AddressOf ContextMenuStrip_Closing
            ContextMenuStrip.Show(Me, New Point(0, Height), ToolStripDropDownDirection.BelowRight)
        End If
    End Sub

    ''' <summary>
    ''' lorsque l'on ferme le menu déroulant
    ''' </summary>
    Private Sub ContextMenuStrip_Closing(ByVal sender As Object, ByVal e As ToolStripDropDownClosingEventArgs)
        Dim menu As ContextMenuStrip = TryCast(sender, ContextMenuStrip)
        If Not menu Is Nothing Then
            ' Detaches from the current ContextMenuStrip property, which must be the menu this
            ' handler was attached to.
            RemoveHandler ContextMenuStrip.Closing, AddressOf ContextMenuStrip_Closing
        End If

        SetButtonDrawState()

        ' For a close caused by a click in the application, the flag records whether that click
        ' landed on the arrow; the mouse-down that follows then skips reopening.
        If e.CloseReason = ToolStripDropDownCloseReason.AppClicked Then
            skipNextOpen = dropDownRectangle.Contains(PointToClient(Cursor.Position))
        End If
    End Sub

    ''' <summary>
    ''' unset the hot style that gets applied during the click operation
    ''' </summary>
    Private Sub SetButtonDrawState()
        ' Bounds is in parent coordinates, so Parent must be set. Hover wins over focus, and focus
        ' wins over Normal.
        If Bounds.Contains(Parent.PointToClient(Cursor.Position)) Then
            State = VisualStyles.PushButtonState.Hot
        ElseIf Focused Then
            State = VisualStyles.PushButtonState.[Default]
        Else
            State = VisualStyles.PushButtonState.Normal
        End If
    End Sub

    ''' <summary>
    ''' computes the location of the icon or image based on the client rectangle 
    ''' and ImageAlign property setting of the control
    ''' </summary>
    Private Function ComputeImageRectangle(ByVal rect As Rectangle) As Rectangle
        ' Callers must ensure Image is not Nothing. Left and Right alignments sit 1 px inside the
        ' edges, while Top and Bottom alignments get no vertical inset. Example: MiddleCenter in
        ' (4,4,78,22) with a 16x16 image gives Y = 4+3 = 7 and X = 4+31 = 35.
        Dim X As Integer = 0
        Dim Y As Integer = 0

        ' computes the X,Y coordinates of the image rectangle based on the ImageRectangle

        Select Case ImageAlign
            Case Drawing.ContentAlignment.BottomCenter
                Y = rect.Bottom - Image.Height
                X = CInt(rect.Left + ((rect.Width - Image.Width) / 2))

            Case Drawing.ContentAlignment.BottomLeft
                Y = rect.Bottom - Image.Height
                X = rect.X + 1

            Case Drawing.ContentAlignment.BottomRight
                Y = rect.Bottom - Image.Height
                X = rect.Right - 1 - Image.Width

            Case Drawing.ContentAlignment.MiddleCenter
                Y = CInt(rect.Top + ((rect.Height - Image.Height) / 2))
                X = CInt(rect.Left + ((rect.Width - Image.Width) / 2))

            Case Drawing.ContentAlignment.MiddleLeft
                Y = CInt(rect.Top + ((rect.Height - Image.Height) / 2))
                X = rect.Left + 1

            Case Drawing.ContentAlignment.MiddleRight
                Y = CInt(rect.Top + ((rect.Height - Image.Height) / 2))
                X = rect.Right - 1 - Image.Width

            Case Drawing.ContentAlignment.TopCenter
                Y = rect.Top
                X = CInt(rect.Left + ((rect.Width - Image.Width) / 2))

            Case Drawing.ContentAlignment.TopLeft
                Y = rect.Top
                X = rect.Left + 1

            Case Drawing.ContentAlignment.TopRight
                Y = rect.Top
                X = rect.Right - 1 - Image.Width

        End Select

        Return New Rectangle(X, Y, Image.Width, Image.Height)
    End Function

    Private Sub f_Agencer_Controle()
        ' Maps the type to the two flags; a value outside these three cases leaves the flags
        ' unchanged.
        Select Case _typeOfSplitButton
            Case eSplitButtonType.ScrollButton
                _showSplit = False
                _showScroll = True
            Case eSplitButtonType.SimpleButton
                _showSplit = False
                _showScroll = False
            Case eSplitButtonType.SplitButton
                _showSplit = True
                _showScroll = True
        End Select
        Me.Invalidate()
    End Sub
#End Region

End Class
#End Region

#Region "VSBaseBox"
''' <summary>
''' Plain drawing model, not a control: a rectangle with fill, border and selection colors that Draw
''' paints onto a caller's Graphics.
''' </summary>
Public Class VSBaseBox
    Implements ICloneable
    Private _Rect As Rectangle
    Private _Selected As Boolean
    Private _BackColor As Color
    Private _BorderColor As Color
    Private _SelectedBorderColor As Color
    Private _ContainerBackColor As Color

    ''' <summary>
    ''' Copies all six fields; Rectangle and Color are structures, so the copy keeps no link to the
    ''' source.
    ''' </summary>
    Public Overridable Sub Copy(ByVal p_Source As VSBaseBox)
        _Rect = p_Source.Rect
        _Selected = p_Source.Selected
        _BackColor = p_Source.BackColor
        _BorderColor = p_Source.BorderColor
        _SelectedBorderColor = p_Source.SelectedBorderColor
        _ContainerBackColor = p_Source.ContainerBackColor
    End Sub

    ''' <summary>
    ''' Derived classes override this to create their own type before calling Copy.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        Dim result As New VSBaseBox()
        result.Copy(Me)
        Return result
    End Function

    Public Property SelectedBorderColor() As Color
        Get
            Return _SelectedBorderColor
        End Get
        Set(ByVal value As Color)
            _SelectedBorderColor = value
        End Set
    End Property

    Public Property Rect() As Rectangle
        Get
            Return _Rect
        End Get
        Set(ByVal Value As Rectangle)

            _Rect = Value
        End Set
    End Property

    ''' <summary>
    ''' Seven pixels larger on each side: Rect (10,10,50,20) gives (3,3,64,34). Draw does not use
    ''' it.
    ''' </summary>
    Public ReadOnly Property SelectionRect() As Rectangle
        Get
            Return Rectangle.Inflate(_Rect, 7, 7)
        End Get
    End Property

    Public Property X() As Integer
        Get
            Return _Rect.X
        End Get
        Set(ByVal Value As Integer)

            ' Writing through the field changes the rectangle in place; going through the Rect
            ' property would change a temporary copy of the structure.
            _Rect.X = Value
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return _Rect.Y
        End Get
        Set(ByVal Value As Integer)

            _Rect.Y = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return _Rect.Width
        End Get
        Set(ByVal Value As Integer)

            _Rect.Width = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return _Rect.Height
        End Get
        Set(ByVal Value As Integer)

            _Rect.Height = Value
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal Value As Color)
            _BackColor = Value
        End Set
    End Property

    Public Property ContainerBackColor() As Color
        Get
            Return _ContainerBackColor
        End Get
        Set(ByVal Value As Color)
            _ContainerBackColor = Value
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal Value As Color)
            _BorderColor = Value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal Value As Boolean)
            _Selected = Value
        End Set
    End Property

    Public Overridable Sub Draw(ByVal g As Graphics)
        ' ' Draw Background...
        Dim b As New SolidBrush(_BackColor)
        ' Each brush and pen is created per call and disposed right after use.
        g.FillRectangle(b, _Rect)
        b.Dispose()
        ' ' Draw Selection Rectangle
        If _Selected Then
            Dim p As Pen
            Dim selrect As Rectangle
            ' selrect ends up equal to _Rect, so the 3-px selection border straddles the same
            ' edges as the normal border.
            selrect = New Rectangle
            p = New Pen(_SelectedBorderColor, 3)
            selrect.X = _Rect.X
            selrect.Y = _Rect.Y
            selrect.Width = _Rect.Width
            selrect.Height = _Rect.Height
            g.DrawRectangle(p, selrect)
            p.Dispose()
        Else
            'Draw Border...
            If Not _BorderColor.Equals(_BackColor) Then
                Dim p As New Pen(_BorderColor, 1)
                g.DrawRectangle(p, _Rect)
                p.Dispose()
            End If
        End If
    End Sub

End Class
#End Region

#Region "VS5LabelsBaseBox"
''' <summary>
''' Extends the box with up to five text lines, stacked in fixed-height rows from the top of Rect.
''' </summary>
Public Class VS5LabelsBaseBox
    Inherits VSBaseBox

    ''' <summary>
    ''' Number of rows drawn, kept between 1 and 5 by the TextLines setter.
    ''' </summary>
    Private _TextLines As Integer  '' Texte heigth = up to 5 lines!...
    Private _Text() As String
    Private _Font As Font
    Private _ForeColor As Color
    Private _TextAlignment As StringAlignment
    Private _TextBrush As SolidBrush
    '' Internal use only...
    Private _LeftMargin As Integer   '' 2...
    ''' <summary>
    ''' Reused for every line: FormatText recolors it and hands it to DrawString through _TextBrush.
    ''' </summary>
    Private _ForeBrush As SolidBrush
    ''' <summary>
    ''' Shared format; f_DrawText resets its alignments before each draw.
    ''' </summary>
    Private _TextFormat As StringFormat  '' String Drawing Helpers...

    Public Sub New()

        ' ReDim(4) gives five slots, indices 0 to 4. Each is set to an empty string, so drawing
        ' never receives Nothing. Two rows are drawn by default.
        ReDim _Text(4)
        _TextLines = 2
        Dim i As Integer
        For i = 0 To _Text.GetUpperBound(0)
            _Text(i) = ""
        Next
        _ForeColor = Color.Black
        _Font = New Font("Times New Roman", 10)
        _ForeBrush = New SolidBrush(Color.Black)
        _LeftMargin = 2
        '' String Drawing Helper...
        _TextFormat = New StringFormat
        _TextAlignment = StringAlignment.Near
        With _TextFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
    End Sub

    ''' <summary>
    ''' Declared Overloads, not Overrides, so a call made with a VSBaseBox-typed argument reaches
    ''' only the base Copy. Font and TextBrush are objects, so the source and the copy share them.
    ''' </summary>
    Public Overloads Sub Copy(ByVal p_Source As VS5LabelsBaseBox)
        MyBase.Copy(p_Source)
        _TextLines = p_Source.TextLines
        Dim i As Integer
        For i = 0 To _Text.GetUpperBound(0)
            _Text(i) = p_Source(i)
        Next

        _Font = p_Source.Font
        _ForeColor = p_Source.ForeColor
        _TextAlignment = p_Source.TextAlignment
        _TextBrush = p_Source.TextBrush

    End Sub

    Public Overrides Function Clone() As Object
        Dim result As New VS5LabelsBaseBox()
        result.Copy(Me)
        Return result
    End Function

    Public Property TextLines() As Integer
        Get
            Return _TextLines
        End Get
        Set(ByVal Value As Integer)
            ' Accepts 1 to 5 and silently ignores anything else, so setting 6 leaves the count
            ' unchanged.
            If Value >= 1 And Value < 6 Then
                _TextLines = Value
            End If
        End Set
    End Property

    Default Public Property Text(ByVal Index As Integer) As String
        Get
            ' The getter is not range-checked: indexes outside 0 to 4 throw, while the setter
            ' ignores them.
            Return _Text(Index)
        End Get
        Set(ByVal Value As String)
            If Index >= 0 And Index < 5 Then
                _Text(Index) = Value
            End If
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal Value As Font)
            _Font = Value
        End Set
    End Property

    Public Property TextAlignment() As StringAlignment
        Get
            Return _TextAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _TextAlignment = Value
        End Set
    End Property

    Public Overridable Property ForeColor() As Color
        Get
            Return _ForeColor
        End Get
        Set(ByVal Value As Color)
            _ForeColor = Value
        End Set
    End Property

    Public Property TextBrush() As SolidBrush
        Get
            Return _TextBrush
        End Get
        Set(ByVal Value As SolidBrush)
            _TextBrush = Value
        End Set
    End Property

    Public Property LeftMargin() As Integer
        Get
            Return _LeftMargin
        End Get
        Set(ByVal Value As Integer)
            _LeftMargin = Value
        End Set
    End Property

    Private Sub f_DrawText(ByVal g As Graphics)
        Dim r As Rectangle
        '' Draw Strings...
        r = New Rectangle
        ' Alignment is copied on every draw so later changes to TextAlignment take effect.
        _TextFormat.Alignment = _TextAlignment
        _TextFormat.LineAlignment = StringAlignment.Center
        ' Example: Rect (10,20,100,40), Font.Height 15 and margin 2 give rows 96 wide and 17 high
        ' at X 12; row 0 is at Y 21 and row 1 at Y 38. Rows are placed without regard to
        ' Rect.Height.
        r.X = Rect.X + _LeftMargin
        r.Width = Rect.Width - _LeftMargin - 2
        r.Height = Font.Height + 2
        Dim sText As String
        Dim i As Integer
        For i = 0 To _TextLines - 1
            ' FormatText must run before each DrawString because it assigns _TextBrush, which is
            ' Nothing on a new instance.
            sText = FormatText(_Text(i), i)
            r.Y = (i * (Font.Height + 2)) + Rect.Y + 1
            g.DrawString(sText, Font, _TextBrush, r, _TextFormat)
        Next i
    End Sub

    Public Overrides Sub Draw(ByVal g As Graphics)
        ' The background and border are painted first, so the text lands on top.
        MyBase.Draw(g)
        f_DrawText(g)
    End Sub

    Protected Overridable Function FormatText(ByVal p_Text As String, ByVal p_Line As Integer) As String
        ' Runs once per line before DrawString and replaces any brush set through TextBrush. The
        ' base version always paints with _ForeBrush, in ForeColor. An override can choose a brush
        ' per line from p_Line.
        _ForeBrush.Color = _ForeColor
        _TextBrush = _ForeBrush
        Return p_Text
    End Function

End Class
#End Region
