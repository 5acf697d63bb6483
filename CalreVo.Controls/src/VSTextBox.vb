Imports System.ComponentModel

''' <summary>
''' Labelled text box: the caption is painted left of the box, with an optional button on each
''' side of it. BoxText holds the last validated value; Text is what the box shows now. Leaving
''' the box validates its text through f_Valider_Saisie, and DataEntryValidated keeps the result.
''' </summary>
Public Class VSTextBox
    Inherits UserControl

    ''' <summary>
    ''' The inner box raises the events that drive validation and TextChanged. Friend access lets
    ''' other code in the assembly reach it.
    ''' </summary>
    Friend WithEvents TextBox1 As New TextBox
    Private _ColorMan As New VSColorManager
    ''' <summary>
    ''' This holds the last assigned or accepted value. TextBox1.Text changes with every keystroke,
    ''' but this field does not.
    ''' </summary>
    Private _BoxText As String = ""
    ''' <summary>
    ''' A value of -1 means the box is placed against the right edge, before any right button.
    ''' </summary>
    Private _BoxLeft As Integer = -1
    Private _BoxWidth As Integer = 100
    Private _BoxDataType As eTextBoxDataType = eTextBoxDataType.Texte
    Private _ZeroValue As eTextBoxZero = eTextBoxZero.ZeroYes
    ''' <summary>
    ''' Integer.MinValue lets every parsed whole number pass the minimum test.
    ''' </summary>
    Private _MinValue As Integer = Integer.MinValue
    ''' <summary>
    ''' This starts True, so a control the user never left counts as valid.
    ''' </summary>
    Private _DataEntryValidated As Boolean = True
    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment = StringAlignment.Near
    Private _LabelUnderline As Boolean = True
    Private _LineColor As Color = SystemColors.Window
    Private _BoxBackColor As Color = SystemColors.Window
    Private _LbtnImage, _RbtnImage As Image
    Private _LbtnVisible, _RbtnVisible As Boolean
    Private _LbtnEnabled As Boolean = True
    ''' <summary>
    ''' f_Layout recomputes these on every paint. They stay Empty while a button is hidden, so hit
    ''' tests and drawing skip it.
    ''' </summary>
    Private _LbtnBounds, _RbtnBounds As Rectangle
    ''' <summary>
    ''' Each flag is set by a press inside its button and cleared on mouse up. While it is set, the
    ''' button is drawn pushed.
    ''' </summary>
    Private _LbtnClic, _RbtnClic As Boolean
    ''' <summary>
    ''' Shared, so one message serves every instance and the program can replace it once for all.
    ''' </summary>
    Private Shared _Msg_IncorrectValue As String = "Valeur incorrecte."

    Public Event LeftButtonClick As EventHandler
    Public Event RightButtonClick As EventHandler

    Public Sub New()
        MyBase.New()
        ' ResizeRedraw matters because f_Layout runs only from OnPaint, so a resize must repaint
        ' to move the box and buttons.
        Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        TextBox1.BorderStyle = BorderStyle.FixedSingle
        Me.Controls.Add(TextBox1)
        Me.Size = New Size(300, 20)
    End Sub

#Region "Propriétés"
    <Category("Libellé"), Localizable(True), DefaultValue("")> _
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal value As String)
            _LabelText = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé"), DefaultValue(GetType(StringAlignment), "Near")> _
    Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal value As StringAlignment)
            _LabelAlignment = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé"), DefaultValue(True)> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal value As Boolean)
            _LabelUnderline = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "Window")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal value As Color)
            _LineColor = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The validated value. Setting it shows it in the box.
    ''' </summary>
    <Category("Box"), DefaultValue(""), Bindable(True)> _
    Public Property BoxText() As String
        Get
            Return _BoxText
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as "", so BoxText never returns Nothing. The value is taken as is,
            ' without going through f_Valider_Saisie.
            _BoxText = If(value, "")
            TextBox1.Text = _BoxText
        End Set
    End Property

    ''' <summary>
    ''' What the box shows now, validated or not. Setting it also sets BoxText.
    ''' </summary>
    <Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            ' Going through BoxText stores the value as the validated one, without validating it.
            BoxText = value
        End Set
    End Property

    <Category("Box"), DefaultValue(-1)> _
    Public Property BoxLeft() As Integer
        Get
            Return _BoxLeft
        End Get
        Set(ByVal value As Integer)
            _BoxLeft = value
            ' Invalidate leads to OnPaint, which runs f_Layout and moves the box.
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), DefaultValue(100)> _
    Public Property BoxWidth() As Integer
        Get
            Return _BoxWidth
        End Get
        Set(ByVal value As Integer)
            _BoxWidth = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), DefaultValue(GetType(eTextBoxDataType), "Texte")> _
    Public Property BoxDataType() As eTextBoxDataType
        Get
            Return _BoxDataType
        End Get
        Set(ByVal value As eTextBoxDataType)
            _BoxDataType = value
            ' A later TextAlign setting overrides this alignment.
            TextBox1.TextAlign = If(value = eTextBoxDataType.Entier, HorizontalAlignment.Right, HorizontalAlignment.Left)
        End Set
    End Property

    ''' <summary>
    ''' With a whole-number box, NonAutorise refuses 0.
    ''' </summary>
    <Category("Box"), DefaultValue(GetType(eTextBoxZero), "ZeroYes")> _
    Public Property ZeroValue() As eTextBoxZero
        Get
            Return _ZeroValue
        End Get
        Set(ByVal value As eTextBoxZero)
            _ZeroValue = value
        End Set
    End Property

    ''' <summary>
    ''' Smallest whole number accepted.
    ''' </summary>
    <Category("Box")> _
    Public Property MinValue() As Integer
        Get
            Return _MinValue
        End Get
        Set(ByVal value As Integer)
            _MinValue = value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property DataEntryValidated() As Boolean
        Get
            Return _DataEntryValidated
        End Get
    End Property

    <Category("Box"), DefaultValue(32767)> _
    Public Property MaxLength() As Integer
        Get
            Return TextBox1.MaxLength
        End Get
        Set(ByVal value As Integer)
            TextBox1.MaxLength = value
        End Set
    End Property

    <Category("Box"), DefaultValue(False)> _
    Public Property Multiline() As Boolean
        Get
            Return TextBox1.Multiline
        End Get
        Set(ByVal value As Boolean)
            TextBox1.Multiline = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), DefaultValue(GetType(Char), "")> _
    Public Property PasswordChar() As Char
        Get
            Return TextBox1.PasswordChar
        End Get
        Set(ByVal value As Char)
            TextBox1.PasswordChar = value
        End Set
    End Property

    <Category("Box"), DefaultValue(GetType(HorizontalAlignment), "Left")> _
    Public Property TextAlign() As HorizontalAlignment
        Get
            Return TextBox1.TextAlign
        End Get
        Set(ByVal value As HorizontalAlignment)
            TextBox1.TextAlign = value
        End Set
    End Property

    <Category("Box"), DefaultValue(False)> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return TextBox1.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            TextBox1.ReadOnly = value
            ' A read-only box shows LemonChiffon; turning read-only off restores BoxBackColor.
            TextBox1.BackColor = If(value, Color.LemonChiffon, _BoxBackColor)
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(GetType(Color), "Window")> _
    Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal value As Color)
            _BoxBackColor = value
            ' While the box is read-only, the colour is only stored; it is applied when read-only
            ' is turned off.
            If Not TextBox1.ReadOnly Then TextBox1.BackColor = value
        End Set
    End Property

    <Category("Boutons"), DefaultValue(GetType(Image), "nothing")> _
    Public Property LbtnImage() As Image
        Get
            Return _LbtnImage
        End Get
        Set(ByVal value As Image)
            _LbtnImage = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Boutons"), DefaultValue(GetType(Image), "nothing")> _
    Public Property RbtnImage() As Image
        Get
            Return _RbtnImage
        End Get
        Set(ByVal value As Image)
            _RbtnImage = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Boutons"), DefaultValue(False)> _
    Public Property LbtnVisible() As Boolean
        Get
            Return _LbtnVisible
        End Get
        Set(ByVal value As Boolean)
            _LbtnVisible = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Boutons"), DefaultValue(False)> _
    Public Property RbtnVisible() As Boolean
        Get
            Return _RbtnVisible
        End Get
        Set(ByVal value As Boolean)
            _RbtnVisible = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Boutons"), DefaultValue(True)> _
    Public Property LbtnEnabled() As Boolean
        Get
            Return _LbtnEnabled
        End Get
        Set(ByVal value As Boolean)
            _LbtnEnabled = value
            Me.Invalidate()
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_IncorrectValue() As String
        Get
            Return _Msg_IncorrectValue
        End Get
        Set(ByVal value As String)
            _Msg_IncorrectValue = value
        End Set
    End Property
#End Region

#Region "Validation"
    Protected Overridable Function f_Valider_Saisie(ByVal p_Text As String) As Boolean
        ' The parsed value is discarded; only the accept or refuse result is returned.
        Return f_Valider_Saisie(p_Text, Nothing)
    End Function

    ''' <summary>
    ''' A text box takes any text. A whole-number box takes an empty text as 0, and refuses what
    ''' is not a number, a number under MinValue, or 0 when ZeroValue is NonAutorise. A refused
    ''' entry shows a message and leaves BoxText as it was.
    ''' </summary>
    Protected Overridable Function f_Valider_Saisie(ByVal p_Text As String, ByRef p_Value As Object) As Boolean
        If _BoxDataType = eTextBoxDataType.Entier Then
            Dim l_Value As Integer
            ' A blank entry becomes "0", so it is refused when ZeroValue is NonAutorise or
            ' MinValue is above 0.
            If p_Text.Trim.Length = 0 Then p_Text = "0"
            ' The trimmed text is parsed. With MinValue 1, " 5 " gives 5 and passes, "0" gives 0
            ' and is refused, and "abc" or a number too large for Integer fails TryParse and is
            ' refused.
            If Not Integer.TryParse(p_Text.Trim, l_Value) OrElse l_Value < _MinValue _
               OrElse (l_Value = 0 AndAlso _ZeroValue = eTextBoxZero.NonAutorise) Then
                ' The whole text is selected so the user can type over it. The message shows the
                ' raw box text, with the caption as its title.
                TextBox1.Select(0, TextBox1.Text.Length)
                MsgBox(_Msg_IncorrectValue & " : " & TextBox1.Text, MsgBoxStyle.Exclamation, LabelText)
                Return False
            End If
            p_Value = l_Value
        Else
            p_Value = p_Text
        End If
        ' The field is set directly, so the box is not rewritten. It stores the untrimmed text ("
        ' 5 " stays " 5 "), or "0" for a blank whole-number entry.
        _BoxText = p_Text
        Return True
    End Function

    Private Sub TextBox1_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TextBox1.Validating
        ' e.Cancel is never set, so focus still leaves on a refused entry. The outcome is kept
        ' only in DataEntryValidated.
        _DataEntryValidated = f_Valider_Saisie(TextBox1.Text, Nothing)
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.TextChanged
        ' This makes the control's own TextChanged fire on each keystroke in the inner box.
        Me.OnTextChanged(e)
    End Sub
#End Region

#Region "Dessin"
    Private Function f_Get_ButtonSize(ByVal p_Image As Image) As Size
        ' With no image, the button is a square 2 px smaller than the box height, and f_DrawButton
        ' draws it as an outline.
        If p_Image Is Nothing Then Return New Size(TextBox1.Height - 2, TextBox1.Height - 2)
        Return p_Image.Size
    End Function

    ''' <summary>
    ''' The box is right-aligned (BoxLeft -1) or starts at BoxLeft; the left button sits just
    ''' before it, the right button just after it, and the caption fills what is left.
    ''' </summary>
    Private Sub f_Layout()
        _LbtnBounds = Rectangle.Empty
        _RbtnBounds = Rectangle.Empty
        ' The right button's width plus a 3 px gap is kept free to the right of the box.
        Dim l_RWidth As Integer = If(_RbtnVisible, f_Get_ButtonSize(_RbtnImage).Width + 3, 0)
        If _BoxLeft > -1 Then
            TextBox1.Left = _BoxLeft
            ' The box width is capped to the room left. With Width 300, BoxLeft 150, BoxWidth 200
            ' and no right button, the width becomes 150. Max 0 keeps it from going negative.
            TextBox1.Width = Math.Max(0, Math.Min(_BoxWidth, Me.Width - _BoxLeft - l_RWidth))
        Else
            TextBox1.Width = _BoxWidth
            ' With Width 300, BoxWidth 100 and no right button, the box starts at 200.
            TextBox1.Left = Me.Width - _BoxWidth - l_RWidth
        End If
        TextBox1.Top = 0
        ' Only a multiline box is stretched to the control's height; a single-line box keeps the
        ' height its font gives.
        If TextBox1.Multiline Then TextBox1.Height = Me.Height
        If _LbtnVisible Then
            _LbtnBounds.Size = f_Get_ButtonSize(_LbtnImage)
            ' The left button ends 2 px before the box and is centred on the box height, with
            ' integer division.
            _LbtnBounds.Location = New Point(TextBox1.Left - _LbtnBounds.Width - 2, (TextBox1.Height - _LbtnBounds.Height) \ 2)
        End If
        If _RbtnVisible Then
            _RbtnBounds.Size = f_Get_ButtonSize(_RbtnImage)
            _RbtnBounds.Location = New Point(TextBox1.Right + 3, (TextBox1.Height - _RbtnBounds.Height) \ 2)
        End If
    End Sub

    Private Sub f_DrawButton(ByVal g As Graphics, ByVal p_Image As Image, ByVal p_Bounds As Rectangle, ByVal p_Clic As Boolean, ByVal p_Enabled As Boolean)
        If p_Bounds.IsEmpty Then Exit Sub
        If p_Image Is Nothing Then
            g.DrawRectangle(Pens.Black, p_Bounds)
            Exit Sub
        End If
        ' The pushed highlight is drawn first, so the image appears on top of it.
        If p_Clic Then _ColorMan.DrawButtonHighlight(g, p_Bounds, False, VSColorManager.HighlightMode.Pushed)
        If p_Enabled AndAlso Me.Enabled Then
            g.DrawImage(p_Image, p_Bounds)
        Else
            ' The image is greyed when its own flag is off or the whole control is disabled. The
            ' right button always passes True, so only the control's Enabled greys it.
            _ColorMan.DrawImageDisabled(g, p_Image, p_Bounds, Me.BackColor)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        f_Layout()
        ' The caption ends 3 px before the left button, or at the box edge. In a multiline control
        ' it takes only the height of one line at the top.
        Dim l_LabelBounds As New Rectangle(0, 0, If(_LbtnVisible, _LbtnBounds.Left - 3, TextBox1.Left), If(TextBox1.Multiline, TextBox1.Font.Height + 4, Me.Height))
        Dim l_Format As New StringFormat
        l_Format.Alignment = _LabelAlignment
        l_Format.LineAlignment = StringAlignment.Center
        l_Format.Trimming = StringTrimming.EllipsisCharacter
        l_Format.FormatFlags = StringFormatFlags.NoWrap
        Using l_Brush As New SolidBrush(If(Me.Enabled, Me.ForeColor, SystemColors.GrayText))
            e.Graphics.DrawString(_LabelText, Me.Font, l_Brush, l_LabelBounds, l_Format)
        End Using
        If _LabelUnderline Then
            Using l_Pen As New Pen(_LineColor)
                ' The underline runs along the bottom pixel row, under the caption width only.
                e.Graphics.DrawLine(l_Pen, 0, Me.Height - 1, l_LabelBounds.Width, Me.Height - 1)
            End Using
        End If
        f_DrawButton(e.Graphics, _LbtnImage, _LbtnBounds, _LbtnClic, _LbtnEnabled)
        f_DrawButton(e.Graphics, _RbtnImage, _RbtnBounds, _RbtnClic, True)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' The left button is tested first, and a disabled left button ignores the press. An Empty
        ' rectangle contains no point.
        If _LbtnBounds.Contains(e.Location) AndAlso _LbtnEnabled Then
            _LbtnClic = True
        ElseIf _RbtnBounds.Contains(e.Location) Then
            _RbtnClic = True
        End If
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Only the flag is checked, so the click is raised on release anywhere, not only over the
        ' button.
        If _LbtnClic Then
            _LbtnClic = False
            Me.Invalidate()
            RaiseEvent LeftButtonClick(Me, EventArgs.Empty)
        ElseIf _RbtnClic Then
            _RbtnClic = False
            Me.Invalidate()
            RaiseEvent RightButtonClick(Me, EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' The hand cursor shows only over a visible, enabled left button; the right button never
        ' gets it.
        Me.Cursor = If(_LbtnVisible AndAlso _LbtnEnabled AndAlso _LbtnBounds.Contains(e.Location), Cursors.Hand, Cursors.Default)
    End Sub
#End Region

End Class
