''' <summary>
''' Borderless calendar that VSDateTimeBox opens under its date button. Picking a day closes it
''' with OK and leaves the day in CurrentDate; Escape closes it with Cancel.
''' </summary>
Public Class VSPickerCalendar
    Inherits Form

    Private WithEvents _Calendar As New MonthCalendar
    Private WithEvents _btn_Today As New Button
    Private _ButtonsVisible As Boolean

    ''' <summary>
    ''' Manual start position lets the caller place the form under its button. KeyPreview makes the
    ''' form's OnKeyDown see Escape and Enter before the calendar does.
    ''' </summary>
    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        KeyPreview = True
        _Calendar.MaxSelectionCount = 1
        _btn_Today.Text = "Aujourd'hui"
        _btn_Today.Dock = DockStyle.Bottom
        _btn_Today.Visible = False
        Controls.Add(_Calendar)
        Controls.Add(_btn_Today)
        ' The form is sized to the calendar alone because the today button starts hidden.
        ClientSize = _Calendar.Size
    End Sub

    Public Property MinDate() As Date
        Get
            Return _Calendar.MinDate
        End Get
        Set(ByVal value As Date)
            _Calendar.MinDate = value
        End Set
    End Property

    Public Property MaxDate() As Date
        Get
            Return _Calendar.MaxDate
        End Get
        Set(ByVal value As Date)
            _Calendar.MaxDate = value
        End Set
    End Property

    Public Property TitleBackColor() As Color
        Get
            Return _Calendar.TitleBackColor
        End Get
        Set(ByVal value As Color)
            _Calendar.TitleBackColor = value
        End Set
    End Property

    Public Property TitleForeColor() As Color
        Get
            Return _Calendar.TitleForeColor
        End Get
        Set(ByVal value As Color)
            _Calendar.TitleForeColor = value
        End Set
    End Property

    Public Property TrailingForeColor() As Color
        Get
            Return _Calendar.TrailingForeColor
        End Get
        Set(ByVal value As Color)
            _Calendar.TrailingForeColor = value
        End Set
    End Property

    Public Property ShowWeekNumbers() As Boolean
        Get
            Return _Calendar.ShowWeekNumbers
        End Get
        Set(ByVal value As Boolean)
            _Calendar.ShowWeekNumbers = value
        End Set
    End Property

    ''' <summary>
    ''' Shows a "today" shortcut button under the calendar.
    ''' </summary>
    Public Property ButtonsVisible() As Boolean
        Get
            Return _ButtonsVisible
        End Get
        Set(ByVal value As Boolean)
            _ButtonsVisible = value
            _btn_Today.Visible = value
            ' The today button is docked at the bottom, so the form grows by the button's height
            ' to make room for it below the calendar.
            ClientSize = New Size(_Calendar.Width, _Calendar.Height + If(value, _btn_Today.Height, 0))
        End Set
    End Property

    Public Property CurrentDate() As Date
        Get
            ' MaxSelectionCount is 1, so SelectionStart is the single picked day. Date drops any
            ' time part.
            Return _Calendar.SelectionStart.Date
        End Get
        Set(ByVal value As Date)
            _Calendar.SetDate(value)
        End Set
    End Property

    ''' <summary>
    ''' The form's colours are forwarded to the calendar so that it matches the form.
    ''' </summary>
    Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
        MyBase.OnBackColorChanged(e)
        _Calendar.BackColor = BackColor
    End Sub

    Protected Overrides Sub OnForeColorChanged(ByVal e As EventArgs)
        MyBase.OnForeColorChanged(e)
        _Calendar.ForeColor = ForeColor
    End Sub

    Private Sub _Calendar_DateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs) Handles _Calendar.DateSelected
        ' Setting DialogResult closes a form shown with ShowDialog, and the picked day stays
        ' readable through CurrentDate.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub _btn_Today_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _btn_Today.Click
        ' Today is selected first so CurrentDate returns it once the form closes.
        _Calendar.SetDate(Today)
        DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode = Keys.Escape Then DialogResult = DialogResult.Cancel
        ' Enter accepts the day currently selected, even if it was only moved to with the keys.
        If e.KeyCode = Keys.Enter Then DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
        MyBase.OnDeactivate(e)
        ' Clicking outside the form deactivates it, and that counts as Cancel. The None test keeps
        ' an OK that was already set. The Visible test skips deactivation while the form is
        ' hidden.
        If Visible AndAlso DialogResult = DialogResult.None Then DialogResult = DialogResult.Cancel
    End Sub

End Class
