Imports System.ComponentModel

''' <summary>
''' Check box with its caption on the right. A click or the space bar toggles Checked and raises
''' CheckedChanged.
''' </summary>
Public Class VSCheckBox
    Inherits UserControl

    ''' <summary>
    ''' Changed only through the Checked setter, so every change repaints the control and raises
    ''' CheckedChanged.
    ''' </summary>
    Private _Checked As Boolean = False
    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment = StringAlignment.Near
    Private _LabelUnderline As Boolean = False
    Private _ImageList As ImageList

    Public Event CheckedChanged As EventHandler

    Public Sub New()
        MyBase.New()
        ' ResizeRedraw repaints all of the control on a resize, which is needed because the label
        ' rectangle depends on Width. Selectable lets the control take focus, and so receive the
        ' space key.
        Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.Selectable, True)
        Me.Size = New Size(150, 20)
    End Sub

    <Category("Box"), DefaultValue(False), Bindable(True)> _
    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal value As Boolean)
            ' Setting the current value returns early, with no repaint and no event. Setting True
            ' twice raises CheckedChanged once.
            If value = _Checked Then Exit Property
            _Checked = value
            Me.Invalidate()
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
        End Set
    End Property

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

    <Category("Libellé"), DefaultValue(False)> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal value As Boolean)
            _LabelUnderline = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' When set, images 0 and 1 are drawn for unchecked and checked in place of the plain box.
    ''' </summary>
    <Category("Box")> _
    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal value As ImageList)
            _ImageList = value
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' A 14-pixel box, centred vertically. With the default height of 20 its top is at y = 3.
        Dim l_Box As New Rectangle(1, (Me.Height - 14) \ 2, 14, 14)
        ' At least two images are needed. With fewer, the plain drawn box is used.
        If _ImageList IsNot Nothing AndAlso _ImageList.Images.Count > 1 Then
            e.Graphics.DrawImage(_ImageList.Images(If(_Checked, 1, 0)), l_Box)
        Else
            ' ButtonState.Normal is zero, so an enabled checked box is just Checked, and a
            ' disabled one adds Inactive.
            ControlPaint.DrawCheckBox(e.Graphics, l_Box, If(_Checked, ButtonState.Checked, ButtonState.Normal) Or If(Me.Enabled, ButtonState.Normal, ButtonState.Inactive))
        End If
        ' The label starts at x = 20, to the right of the box, which spans x = 1 to 15.
        Dim l_Label As New Rectangle(20, 0, Me.Width - 20, Me.Height)
        Dim l_Format As New StringFormat
        l_Format.Alignment = _LabelAlignment
        l_Format.LineAlignment = StringAlignment.Center
        l_Format.Trimming = StringTrimming.EllipsisCharacter
        l_Format.FormatFlags = StringFormatFlags.NoWrap
        Using l_Brush As New SolidBrush(If(Me.Enabled, Me.ForeColor, SystemColors.GrayText))
            e.Graphics.DrawString(_LabelText, Me.Font, l_Brush, l_Label, l_Format)
        End Using
        If _LabelUnderline Then e.Graphics.DrawLine(SystemPens.ControlDark, 20, Me.Height - 1, Me.Width, Me.Height - 1)
        ' Drawn around the label only. OnGotFocus and OnLostFocus invalidate the control so that
        ' this rectangle appears and disappears.
        If Me.Focused Then ControlPaint.DrawFocusRectangle(e.Graphics, l_Label)
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        ' Focus is taken before the toggle, so the space key then reaches OnKeyDown.
        Me.Focus()
        Me.Checked = Not _Checked
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        ' Other keys only go to the base handler.
        If e.KeyCode = Keys.Space Then Me.Checked = Not _Checked
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        Me.Invalidate()
    End Sub

End Class
