' A labelled colour chooser: a tool strip holding a colour-picker button sits at the right edge or
' at a set offset, and the label is drawn in the space to its left with an optional underline. The
' current colour is kept as one ARGB integer, and setting it rebuilds the button's swatch image. A
' pick from the button goes through that same setter and then raises ColorChanged. Each paint
' first works out scale factors from the parent form's auto-scale settings, then places the strip
' and draws the label. BindData ties SelectedColorARGB to a data source field.
Imports System.ComponentModel

Public Class VSColorPad

    ''' <summary>
    ''' The only stored copy of the colour; SelectedColor converts to and from it, so the two
    ''' properties always agree.
    ''' </summary>
    Private _SelectedColorARGB As Integer
    Private _ColorButton As New VSToolStripColorPickerButton
    ''' <summary>
    ''' -1 means no fixed position, and f_DrawToolStrip then pushes the strip against the right
    ''' edge.
    ''' </summary>
    Private _BoxLeft As Integer = -1
    ''' <summary>
    ''' Sets the swatch bitmap size and the strip height, and through OnPaint the control's own
    ''' height.
    ''' </summary>
    Private _BoxSize As Integer = 21  ' Taille en pixels de la boite de saisie
    Private _LabelText As String = ""
    Private _LabelFormat As System.Drawing.StringFormat
    Private _LabelAlignment As StringAlignment
    Private _LabelUnderline As Boolean = True
    Private _LineColor As Color
    Protected _BindData As System.Windows.Forms.Binding
    ''' <summary>
    ''' Recomputed on every paint and stays 1.0 until the first one.
    ''' </summary>
    Private _XScaleFactor As Single = 1.0F
    Private _YScaleFactor As Single = 1.0F

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        InitializeProperties()

    End Sub

    Private Sub InitializeProperties()
        ' UserPaint with AllPaintingInWmPaint and DoubleBuffer makes all drawing happen in OnPaint
        ' on a buffer, which avoids flicker.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)

        ' Initialize fields 
        _LabelFormat = New StringFormat
        _LabelAlignment = StringAlignment.Near
        With _LabelFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
        _LineColor = System.Drawing.SystemColors.Window
        With _ColorButton
            .BackColor = Color.Transparent
            .DisplayStyle = ToolStripItemDisplayStyle.Image
            .IsHorizontal = True
            .ShowDropDownArrow = False
        End With
        ' The palette is filled and the picker built before the button joins the strip and before
        ' the first colour is set.
        f_Charger_Couleurs()
        ts_Couleur.Items.Add(_ColorButton)
        ' Goes through the property, not the field, so the first swatch image is built. White is
        ' &HFFFFFFFF, which as a signed Integer is -1 and matches the DefaultValue(-1) on
        ' SelectedColorARGB.
        Me.SelectedColorARGB = Color.White.ToArgb
        ts_Couleur.Height = _BoxSize
        AddHandler _ColorButton.ColorClick, AddressOf ColorButton_Click

    End Sub

    Public Overloads Sub Dispose()
        ' Skips unhooking once disposed, and any failure from RemoveHandler is swallowed. Because
        ' this is declared Overloads, it runs only when called through a VSColorPad reference.
        If Not Me.IsDisposed Then
            Try
                RemoveHandler _ColorButton.ColorClick, AddressOf ColorButton_Click
            Catch
            End Try
        End If
        MyBase.Dispose()
    End Sub

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Overloads ReadOnly Property [Text]() As String
        Get
            Return ""
        End Get
    End Property

    <Category("Libellé")> _
    <Description("Texte du libellé devant la boite de saisie de la valeur.")> _
    <DefaultValue("")> _
    <Localizable(True)> _
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal value As String)
            _LabelText = value
            Invalidate()
        End Set
    End Property
    <Category("Libellé")> _
    <Description("Indique si le libellé doit être souligné.")> _
    <DefaultValue(True)> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal value As Boolean)
            _LabelUnderline = value
            Invalidate()
        End Set
    End Property
    <Category("Libellé")> _
    <Description("Alignement horizontal du libellé.")> _
    <DefaultValue(GetType(System.Drawing.StringAlignment), "Near")> _
   Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal value As StringAlignment)
            _LabelAlignment = value
            Invalidate()
        End Set
    End Property
    <Category("Couleurs")> _
    <Description("Indique la couleur de la ligne sous le libellé.")> _
    <DefaultValue(GetType(System.Drawing.Color), "Window")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal value As Color)
            _LineColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Setting replaces the list and rebuilds the picker from it.
    ''' </summary>
    Public Property Colors() As System.Collections.Generic.List(Of System.Drawing.Color)
        Get
            Return _ColorButton.Colors
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of System.Drawing.Color))
            _ColorButton.Colors = value
            _ColorButton.InitializeColorPicker()
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to the button; unlike Colors, it does not rebuild the picker.
    ''' </summary>
    Public Property RowCount As Integer
        Get
            Return _ColorButton.RowCount
        End Get
        Set(value As Integer)
            _ColorButton.RowCount = value
        End Set
    End Property

    Public Property ColumnCount As Integer
        Get
            Return _ColorButton.ColumnCount
        End Get
        Set(value As Integer)
            _ColorButton.ColumnCount = value
        End Set
    End Property

    <DefaultValue(GetType(System.Drawing.Color), "255, 255, 255, 255")> _
    <Category("Appearance")> _
    <Description("Obtient ou définit la couleur sélectionnée")> _
    Public Property SelectedColor() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(_SelectedColorARGB)
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' For example, Color.Red gives ToArgb = &HFFFF0000, which is -65536.
            SelectedColorARGB = value.ToArgb
        End Set
    End Property

    <DefaultValue(-1)> _
    <Category("Appearance")> _
    <Description("Obtient ou définit la couleur sélectionnée (sous forme d'entier")> _
    <Bindable(True)> _
    Public Property SelectedColorARGB() As Integer
        Get
            Return _SelectedColorARGB
        End Get
        Set(ByVal value As Integer)
            _SelectedColorARGB = value
            ' A new swatch bitmap is made on each set, and Refresh repaints at once rather than
            ' waiting like Invalidate.
            _ColorButton.Image = f_Creer_Bitmap_Couleur(Color.FromArgb(_SelectedColorARGB))
            Refresh()
        End Set
    End Property

    <Category("Box")> _
    <Description("Position gauche de la partie 'boite' du controle.")> _
    <DefaultValue(-1)> _
    Public Property BoxLeft() As Integer
        Get
            Return _BoxLeft
        End Get
        Set(ByVal value As Integer)
            ' Given in unscaled units and multiplied by _XScaleFactor when painting.
            _BoxLeft = value
            Invalidate()
        End Set
    End Property

    Private Sub f_Charger_Couleurs()
        ' 3 rows by 4 columns give 12 cells for the 11 colours added below.
        _ColorButton.RowCount = 3
        _ColorButton.ColumnCount = 4
        With _ColorButton.Colors
            'pastel
            .Add(Color.FromArgb(128, 255, 255))
            .Add(Color.FromArgb(204, 255, 128))
            .Add(Color.FromArgb(128, 255, 128))
            .Add(Color.FromArgb(255, 255, 128))
            .Add(Color.FromArgb(255, 204, 128))
            .Add(Color.FromArgb(255, 128, 128))
            'non pastel
            .Add(Color.FromArgb(255, 0, 0))
            .Add(Color.FromArgb(255, 128, 255))
            .Add(Color.FromArgb(204, 128, 255))
            .Add(Color.FromArgb(128, 128, 255))
            .Add(Color.FromArgb(128, 204, 255))
        End With
        ' Called after the list is filled so the picker shows these colours.
        _ColorButton.InitializeColorPicker()
    End Sub

    Private Function f_Creer_Bitmap_Couleur(ByVal p_Color As Color) As Image
        Dim oImage As Image
        Dim taille As Integer = _BoxSize

        ' Both fill and border use size-1, so the one-pixel border's right and bottom edges stay
        ' inside the bitmap: for 21 px, the border runs from pixel 0 to pixel 20.
        oImage = New Bitmap(taille, taille)
        Using objBrush As New System.Drawing.SolidBrush(p_Color)
            With Graphics.FromImage(oImage)
                .FillRectangle(objBrush, New Rectangle(0, 0, taille - 1, taille - 1))
                Using oPen As New Pen(Brushes.Black, 1)
                    .DrawRectangle(oPen, New Rectangle(0, 0, taille - 1, taille - 1))
                End Using
                .Flush()
                ' The Graphics is disposed here because With does not dispose it; the bitmap
                ' itself is handed to the caller.
                .Dispose()
            End With
        End Using
        Return oImage
    End Function

    Private Sub f_DrawToolStrip()
        Dim oLeftTool As Integer

        ' For example, BoxLeft 100 on a form in Dpi mode at 120 DPI gives a factor of 1.25 and a
        ' left of 125.
        If _BoxLeft > -1 Then
            oLeftTool = CInt(_BoxLeft * _XScaleFactor)
        Else
            oLeftTool = Me.Width - ts_Couleur.Width
        End If
        With ts_Couleur
            .Visible = True
            .Top = 0
            .Left = oLeftTool
        End With
    End Sub

    Private Sub f_DrawLabel(ByVal g As Graphics)
        Dim oBrush As SolidBrush
        Dim oRect As New Rectangle

        If Me.Enabled Then
            oBrush = New SolidBrush(Me.ForeColor)
        Else
            oBrush = New SolidBrush(SystemColors.GrayText)
        End If
        oRect.X = 0
        oRect.Y = 0
        ' The label fills the width up to the strip's left edge; NoWrap and EllipsisCharacter cut
        ' long text with "...".
        oRect.Width = ts_Couleur.Left
        oRect.Height = Me.Height
        _LabelFormat.Alignment = _LabelAlignment
        _LabelFormat.LineAlignment = StringAlignment.Center
        g.DrawString(_LabelText, Me.Font, oBrush, oRect, _LabelFormat)
        oBrush.Dispose()
        If _LabelUnderline Then
            Dim oPoint1 As New Point(0, Me.Height - 1)
            ' The underline spans the same width as the label, on the control's bottom pixel row.
            Dim oPoint2 As New Point(oRect.Width, Me.Height - 1)
            Dim oPen As New Pen(_LineColor)

            g.DrawLine(oPen, oPoint1, oPoint2)
            oPen.Dispose()
        End If
    End Sub

    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        ' Binds the property by its name. Format converts source values into the control, and
        ' Parse converts them back.
        _BindData = New System.Windows.Forms.Binding("SelectedColorARGB", DataSource, DataMember)
        Me.DataBindings.Add(_BindData)
        AddHandler _BindData.Format, AddressOf OnBindingFormat_Integer
        AddHandler _BindData.Parse, AddressOf OnBindingParse_Integer
    End Sub

    Private Sub OnBindingFormat_Integer(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        ' DBNull becomes 0, which is black with alpha 0, so fully transparent.
        If IsDBNull(cevent.Value) Then
            cevent.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Leaves the value unchanged, so the raw ARGB integer is written back to the source.
    ''' </summary>
    Private Sub OnBindingParse_Integer(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)
    End Sub

    ''' <summary>
    ''' Raised only from ColorButton_Click, not when code or a binding sets the colour.
    ''' </summary>
    Public Event ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)

        ' Font mode divides by a 6x13 base character size, so 7x15 gives about 1.17 horizontally.
        ' Dpi mode divides by 96, so 144 DPI gives 1.5. With no parent form, no dimensions, or any
        ' other mode, both factors are 1.
        If Me.ParentForm Is Nothing OrElse _
           Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
            _XScaleFactor = 1.0F
            _YScaleFactor = 1.0F
        Else
            If Me.ParentForm.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font Then
                _XScaleFactor = ParentForm.CurrentAutoScaleDimensions.Width / 6.0F
                _YScaleFactor = ParentForm.CurrentAutoScaleDimensions.Height / 13.0F
            ElseIf Me.ParentForm.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi Then
                _XScaleFactor = ParentForm.CurrentAutoScaleDimensions.Width / 96.0F
                _YScaleFactor = ParentForm.CurrentAutoScaleDimensions.Height / 96.0F
            Else
                _XScaleFactor = 1.0F
                _YScaleFactor = 1.0F
            End If
        End If
        ' Height is forced to the strip's height on every paint, so a Height set elsewhere does
        ' not last.
        Me.Height = ts_Couleur.Height
        f_DrawToolStrip()
        f_DrawLabel(pe.Graphics)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' Repaints so that a right-aligned strip moves with the new width.
        Invalidate()
    End Sub

    Private Sub ColorButton_Click(ByVal sender As Object, ByVal new_color As Color)
        Dim new_value As Integer = new_color.ToArgb

        ' Picking the colour already selected does nothing: no focus change and no event.
        If new_value <> _SelectedColorARGB Then
            ' The control takes focus before the value changes and ColorChanged is raised.
            Me.[Select]()
            Me.Focus()
            Me.SelectedColorARGB = new_value
            RaiseEvent ColorChanged(Me, New System.EventArgs)
        End If
    End Sub


End Class
