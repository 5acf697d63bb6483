' Draws one read-only DataGrid text column, and turns the raw cell value into display text
' according to the column's kind: integer, decimal, time span in minutes, date, boolean check
' image, or plain text. Paint (screen) and PrintCell (printing) each build a
' VSFormatCellEventArgs, raise CellFormat so handlers can change the brushes, text, font or image,
' and then either draw an ImageList image or pass the cell to f_DrawCell. f_DrawCell chooses a
' formatter by _ColumnType. The formatters share a number format string that is built lazily and
' cached until a formatting property changes. Paint also records the column's left edge and raises
' LocationChanged when that edge moves.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Strings

Public Class VSDataGridTextBoxColumn
    Inherits DataGridTextBoxColumn

    Public Event CellFormat As VSFormatCellEventHandler

    ' fired when the left coordinate of column changes
    Public Event LocationChanged As VSGridColumnMovedEventHandler

    ''' <summary>
    ''' Table number passed into every VSFormatCellEventArgs, so CellFormat handlers can tell which
    ''' table the cell belongs to; it stays 0 unless the two-argument constructor is used.
    ''' </summary>
    Private _Table As Integer = 0
    Private _ColumnIndex As Integer
    Private _ImageList As ImageList
    ''' <summary>
    ''' Three slots (VB upper bound 2): index 0 is the false image, 1 the true image, and 2 the true
    ''' image for the current row. f_LoadBoolIcons fills them on first use.
    ''' </summary>
    Private _BoolImage(2) As System.Drawing.Image
    Private _ImageLoaded As Boolean = False
    ''' <summary>
    ''' Chooses the formatter in f_DrawCell and the pattern built by f_Init_BoxFormat; it can be set
    ''' directly or derived from DataColumnType.
    ''' </summary>
    Private _ColumnType As eTextBoxColumnType
    Private _DataColumnType As Type = Nothing
    ''' <summary>
    ''' One StringFormat shared by every cell of the column, so any per-cell change to it (as for
    ''' centred cells) must be undone after drawing.
    ''' </summary>
    Protected _StringFormat As System.Drawing.StringFormat

    Private _LeftUnit As String = ""
    Private _RightUnit As String = ""
    ''' <summary>
    ''' Cached format string built from Format, _ColumnType, _ThousandsVisible, _DecimalDigits and
    ''' the units; it is only valid while _FormatLoaded is True.
    ''' </summary>
    Private _BoxFormat As String = ""
    Private _ExportFormat As String = ""
    Private _ExportVisible As Boolean = True
    ''' <summary>
    ''' Cache flag. Setters of the properties that feed _BoxFormat reset it, and each formatter
    ''' rebuilds the format when it finds the flag False.
    ''' </summary>
    Private _FormatLoaded As Boolean = False

    ''' <summary>
    ''' Controls how zero numeric values look: ZeroYesHide draws them as empty text, and ZeroYesGray
    ''' draws them with _GrayBrush.
    ''' </summary>
    Private _ZeroValue As eTextBoxZero
    Private _ThousandsVisible As Boolean = False
    Protected _DBNullVisible As Boolean = False
    Protected _ValueVisible As Boolean = True


    Private _FilterVisible As Boolean = True
    Private _SumVisible As Boolean = False
    Private _SumLeftText As String = ""
    Private _SumRightText As String = ""

    Private _DecimalDigits As Integer

    Private _Autosize As Boolean = False
    Private _AutosizeToContent As Boolean = False
    Private _AutosizeToHeaderText As Boolean = False
    Private _MaxWidth As Integer = Integer.MaxValue
    Private _MinWidth As Integer = 0

    ''' <summary>
    ''' Last left X coordinate seen in Paint; it is compared on every paint to detect column moves.
    ''' </summary>
    Private _Left As Integer
    Private _MinDate As Date
    ''' <summary>
    ''' Brush owned by this column for greyed zero values; it is released in Dispose.
    ''' </summary>
    Private _GrayBrush As SolidBrush

    ''' <summary>
    ''' Releases the base column first, then the grey brush. Any exception from the brush disposal
    ''' is swallowed.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        MyBase.Dispose(disposing)

        Try
            Me._GrayBrush.Dispose()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Runs the single-argument constructor first, so every default is set before the table number
    ''' is stored.
    ''' </summary>
    Public Sub New(ByVal Table As Integer, ByVal Column As Integer)
        Me.New(Column)
        Me._Table = Table
    End Sub

    ''' <summary>
    ''' The column starts read-only and string-typed, with near-aligned, vertically centred,
    ''' single-line text trimmed with an ellipsis; zeros are hidden and two decimal digits are used.
    ''' </summary>
    Public Sub New(ByVal p_ColumnIndex As Integer)

        MyBase.New()

        MyBase.ReadOnly = True

        Me._ColumnIndex = p_ColumnIndex

        Me._ColumnType = eTextBoxColumnType.String

        Me._ImageList = Nothing

        Me._StringFormat = New System.Drawing.StringFormat
        With Me._StringFormat
            .Alignment = System.Drawing.StringAlignment.Near
            .LineAlignment = System.Drawing.StringAlignment.Center
            .Trimming = System.Drawing.StringTrimming.EllipsisCharacter
            .FormatFlags = Drawing.StringFormatFlags.NoWrap

        End With

        Me._ZeroValue = eTextBoxZero.ZeroYesHide
        Me._DecimalDigits = 2
        Me._Left = 0
        ' Nothing assigns the Date type's default value, which f_Format_Date treats as the empty
        ' date until MinDate is set.
        Me._MinDate = Nothing
        Me._GrayBrush = New SolidBrush(System.Drawing.Color.Gray)

    End Sub

    Public Property ImageList() As ImageList
        Get
            Return Me._ImageList
        End Get
        Set(ByVal Value As ImageList)
            Me._ImageList = Value
        End Set
    End Property

    Public Property ColumnType() As eTextBoxColumnType
        Get
            Return Me._ColumnType
        End Get
        Set(ByVal Value As eTextBoxColumnType)
            Me._ColumnType = Value
            Me._FormatLoaded = False
        End Set
    End Property

    Friend Property ColumnIndex() As Integer
        Get
            Return Me._ColumnIndex
        End Get
        Set(ByVal Value As Integer)
            Me._ColumnIndex = Value
        End Set
    End Property

    Public Property DataColumnType() As Type
        Get
            Return Me._DataColumnType
        End Get
        Set(ByVal Value As Type)
            Me._DataColumnType = Value
            If Value Is System.Type.GetType("System.Boolean") Then
                Me._ColumnType = eTextBoxColumnType.Boolean
            ElseIf Value Is System.Type.GetType("System.Byte") Then
                Me._ColumnType = eTextBoxColumnType.Integer
            ElseIf Value Is System.Type.GetType("System.Int16") Then
                Me._ColumnType = eTextBoxColumnType.Integer
            ElseIf Value Is System.Type.GetType("System.Int32") Then
                Me._ColumnType = eTextBoxColumnType.Integer
            ElseIf Value Is System.Type.GetType("System.Int64") Then
                Me._ColumnType = eTextBoxColumnType.Integer
            ElseIf Value Is System.Type.GetType("System.Decimal") Then
                Me._ColumnType = eTextBoxColumnType.Decimal
            ElseIf Value Is System.Type.GetType("System.Double") Then
                Me._ColumnType = eTextBoxColumnType.Decimal
            ElseIf Value Is System.Type.GetType("System.DateTime") Then
                Me._ColumnType = eTextBoxColumnType.Date
            Else
                Me._ColumnType = eTextBoxColumnType.String
            End If

        End Set
    End Property

    ''' <summary>
    ''' Casts the owning grid and fails if the column is not in a table style hosted by a
    ''' VSDataGrid. Paint and PrintCell call it on every cell.
    ''' </summary>
    Public ReadOnly Property VSDataGrid() As VSDataGrid
        Get
            Return CType(Me.DataGridTableStyle.DataGrid, CalreVo.Controls.VSDataGrid)
        End Get
    End Property

    Public Property DecimalDigits() As Integer
        Get
            Return Me._DecimalDigits
        End Get
        Set(ByVal Value As Integer)

            If Value >= 0 And Value <= 10 Then
                Me._DecimalDigits = Value
            Else
                Me._DecimalDigits = 0
            End If
            Me._FormatLoaded = False

        End Set
    End Property

    Public Property ZeroValue() As eTextBoxZero
        Get
            Return Me._ZeroValue
        End Get
        Set(ByVal Value As eTextBoxZero)

            Me._ZeroValue = Value

        End Set
    End Property

    Public Property ThousandsVisible() As Boolean
        Get
            Return Me._ThousandsVisible
        End Get
        Set(ByVal Value As Boolean)

            Me._ThousandsVisible = Value
            Me._FormatLoaded = False

        End Set
    End Property

    Public Property DBNullVisible() As Boolean
        Get
            Return (Me._DBNullVisible)
        End Get
        Set(ByVal Value As Boolean)
            Me._DBNullVisible = Value
        End Set
    End Property

    Public Property FilterVisible() As Boolean
        Get
            Return (Me._FilterVisible)
        End Get

        Set(ByVal Value As Boolean)
            Me._FilterVisible = Value
        End Set
    End Property

    Public Property SumVisible() As Boolean
        Get
            Return (Me._SumVisible)
        End Get
        Set(ByVal Value As Boolean)
            Me._SumVisible = Value
        End Set
    End Property

    Public Property SumLeftText() As String
        Get
            Return (Me._SumLeftText)
        End Get
        Set(ByVal Value As String)
            Me._SumLeftText = Value
        End Set
    End Property

    Public Property SumRightText() As String
        Get
            Return (Me._SumRightText)
        End Get
        Set(ByVal Value As String)
            Me._SumRightText = Value
        End Set
    End Property

    Public Property LeftUnit() As String
        Get
            Return (Me._LeftUnit)
        End Get
        Set(ByVal Value As String)
            Me._LeftUnit = Value
            Me._FormatLoaded = False
        End Set
    End Property

    Public Property RightUnit() As String
        Get
            Return (Me._RightUnit)
        End Get
        Set(ByVal Value As String)
            Me._RightUnit = Value
            Me._FormatLoaded = False
        End Set
    End Property

    ''' <summary>
    ''' Writes straight through to the shared _StringFormat, so it applies to every cell of the
    ''' column except where f_DrawCell temporarily centres the text.
    ''' </summary>
    Public Property TextAlignment() As StringAlignment
        Get
            Return Me._StringFormat.Alignment
        End Get
        Set(ByVal Value As StringAlignment)
            Me._StringFormat.Alignment = Value
        End Set
    End Property

    Public Property LineAlignment() As StringAlignment
        Get
            Return Me._StringFormat.LineAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            Me._StringFormat.LineAlignment = Value
        End Set
    End Property

    Public Property Autosize() As Boolean
        Get
            Return (Me._Autosize)
        End Get
        Set(ByVal Value As Boolean)
            Me._Autosize = Value
        End Set
    End Property

    Public Property AutoSizeToContent() As Boolean
        Get
            Return Me._AutosizeToContent
        End Get
        Set(ByVal Value As Boolean)
            Me._AutosizeToContent = Value
        End Set
    End Property

    Public Property AutoSizeToHeaderText() As Boolean
        Get
            Return Me._AutosizeToHeaderText
        End Get
        Set(ByVal Value As Boolean)
            Me._AutosizeToHeaderText = Value
        End Set
    End Property

    Public Property MaxWidth() As Integer
        Get
            Return (Me._MaxWidth)
        End Get
        Set(ByVal Value As Integer)

            If Value >= Me._MinWidth Then Me._MaxWidth = Value

        End Set
    End Property

    Public Property MinWidth() As Integer
        Get
            Return (Me._MinWidth)
        End Get
        Set(ByVal Value As Integer)

            If Value <= Me._MaxWidth Then Me._MinWidth = Value

        End Set
    End Property

    ''' <summary>
    ''' Left edge in pixels as last painted; it only changes when Paint runs.
    ''' </summary>
    Public ReadOnly Property Left() As Integer
        Get
            Return Me._Left
        End Get
    End Property

    ''' <summary>
    ''' Date drawn as empty text by f_Format_Date when the cell value equals it exactly.
    ''' </summary>
    Public Property MinDate() As Date
        Get
            Return _MinDate
        End Get
        Set(ByVal Value As Date)
            _MinDate = Value
        End Set
    End Property

    Public Property ValueVisible() As Boolean
        Get
            Return Me._ValueVisible
        End Get
        Set(ByVal Value As Boolean)
            Me._ValueVisible = Value
        End Set
    End Property

    Public Property ExportFormat() As String
        Get
            Return _ExportFormat
        End Get
        Set(ByVal Value As String)
            _ExportFormat = Value
        End Set
    End Property

    Public Property ExportVisible() As Boolean
        Get
            Return _ExportVisible
        End Get
        Set(ByVal Value As Boolean)
            _ExportVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads the three boolean images once from the assembly's resImages resources, converting
    ''' icons to bitmaps. With solid grid lines the false slot stays Nothing, so false cells show
    ''' only the background; with other line styles a NoCheck image is loaded for false. A missing
    ''' resource leaves its slot Nothing, and f_DrawCell then skips drawing it.
    ''' </summary>
    Private Sub f_LoadBoolIcons()

        Dim l_IconImage As System.Drawing.Icon

        Dim rm As System.Resources.ResourceManager = New System.Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)

        ' Images used.
        If Me.DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then

            Me._BoolImage(0) = Nothing
            l_IconImage = CType(rm.GetObject("Check16_NoBox"), System.Drawing.Icon)
            If l_IconImage Is Nothing Then
                Me._BoolImage(1) = Nothing
            Else
                Me._BoolImage(1) = l_IconImage.ToBitmap
            End If
            l_IconImage = CType(rm.GetObject("ReverseCheck16_NoBox"), System.Drawing.Icon)
            If l_IconImage Is Nothing Then
                Me._BoolImage(2) = Nothing
            Else
                Me._BoolImage(2) = l_IconImage.ToBitmap
            End If
        Else
            l_IconImage = CType(rm.GetObject("NoCheck"), System.Drawing.Icon)
            If l_IconImage Is Nothing Then
                Me._BoolImage(0) = Nothing
            Else
                Me._BoolImage(0) = l_IconImage.ToBitmap
            End If
            l_IconImage = CType(rm.GetObject("Check"), System.Drawing.Icon)
            If l_IconImage Is Nothing Then
                Me._BoolImage(1) = Nothing
            Else
                Me._BoolImage(1) = l_IconImage.ToBitmap
            End If
            l_IconImage = CType(rm.GetObject("ReverseCheck"), System.Drawing.Icon)
            If l_IconImage Is Nothing Then
                Me._BoolImage(2) = Nothing
            Else
                Me._BoolImage(2) = l_IconImage.ToBitmap
            End If
        End If

        Me._ImageLoaded = True

    End Sub

    ''' <summary>
    ''' Builds _BoxFormat and marks it loaded. A non-empty base Format wins as-is; otherwise the
    ''' pattern comes from the column kind. Units are wrapped in double quotes so .NET custom
    ''' numeric formatting prints them literally, separated by a space; for example, LeftUnit "$" on
    ''' a thousands decimal column gives "$" #,0.00. Text, String and MinTimeSpan fall to the empty
    ''' pattern.
    ''' </summary>
    Private Sub f_Init_BoxFormat()

        Me._FormatLoaded = True

        If Me.Format.Length > 0 Then

            Me._BoxFormat = Me.Format

        Else

            Select Case Me._ColumnType

                Case eTextBoxColumnType.Integer

                    If Me._ThousandsVisible Then
                        Me._BoxFormat = "#,0"
                    Else
                        Me._BoxFormat = "0"
                    End If
                    If Me._LeftUnit.Length > 0 Then Me._BoxFormat = """" + Me._LeftUnit + """ " + Me._BoxFormat
                    If Me._RightUnit.Length > 0 Then Me._BoxFormat = Me._BoxFormat + " """ + Me._RightUnit + """"


                Case eTextBoxColumnType.Decimal, eTextBoxColumnType.Pourcent

                    If Me._ThousandsVisible Then
                        ' The pattern is padded with zeros to the digit count: with 2 digits
                        ' "#,0." (4 chars) pads to length 6, giving "#,0.00". With 0 digits it
                        ' stays "#,0.", which shows no fraction.
                        Me._BoxFormat = "#,0.".PadRight(Me._DecimalDigits + 4, "0"c)
                    Else
                        ' Same padding without a group separator: 2 digits pad "0." to length 4,
                        ' giving "0.00".
                        Me._BoxFormat = "0.".PadRight(Me._DecimalDigits + 2, "0"c)
                    End If
                    If Me._LeftUnit.Length > 0 Then Me._BoxFormat = """" + Me._LeftUnit + """ " + Me._BoxFormat
                    If Me._RightUnit.Length > 0 Then Me._BoxFormat = Me._BoxFormat + " """ + Me._RightUnit + """"


                Case eTextBoxColumnType.Date
                    ' Standard short date pattern of the current culture.
                    Me._BoxFormat = "d"

                Case Else
                    Me._BoxFormat = ""

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Returns display text for an integer column. Non-numeric text, including an empty string from
    ''' a DBNull value, gives empty text. Numeric text is converted to Long, so a fractional value
    ''' such as 12.7 is rounded by the VB conversion before formatting.
    ''' </summary>
    Private Function f_Format_Integer(ByVal Value As String) As String

        If Not Me._FormatLoaded Then Me.f_Init_BoxFormat()

        If IsNumeric(Value) Then

            Dim l_Value As Long
            l_Value = CType(Value, Long)
            ' Zero is hidden only in ZeroYesHide mode; in ZeroYesGray mode it is formatted
            ' normally and greyed by f_Get_ForeColor_Integer.
            If l_Value = 0 AndAlso Me._ZeroValue = eTextBoxZero.ZeroYesHide Then
                Return ""
            Else
                Return l_Value.ToString(Me._BoxFormat)
            End If

        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Same rules as f_Format_Integer, but the value keeps its fraction as a Decimal, so 3.456 with
    ''' two digits shows 3.46.
    ''' </summary>
    Private Function f_Format_Decimal(ByVal Value As String) As String

        If Not Me._FormatLoaded Then Me.f_Init_BoxFormat()

        If IsNumeric(Value) Then

            Dim l_Value As Decimal
            l_Value = CType(Value, Decimal)
            If l_Value = 0 AndAlso Me._ZeroValue = eTextBoxZero.ZeroYesHide Then
                Return ""
            Else
                Return l_Value.ToString(Me._BoxFormat)
            End If

        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Non-date text gives empty output. A parsed date equal to _MinDate is shown as empty, which
    ''' lets a sentinel date stand for "no date".
    ''' </summary>
    Private Function f_Format_Date(ByVal Value As String) As String

        If Not Me._FormatLoaded Then Me.f_Init_BoxFormat()

        If IsDate(Value) Then

            Dim l_Value As Date
            l_Value = CType(Value, Date)
            If l_Value = _MinDate Then
                Return ""
            Else
                Return l_Value.ToString(Me._BoxFormat)
            End If

        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Treats the value as a number of minutes. With no format, it prints whole hours (which may
    ''' exceed 24) and two-digit minutes: 135 gives 2:15, and 1500 gives 25:00. A non-empty Format
    ''' is used as a composite format string with the TimeSpan as argument 0.
    ''' </summary>
    Private Function f_Format_MinTimeSpan(ByVal Value As String) As String

        If Not Me._FormatLoaded Then Me.f_Init_BoxFormat()

        If IsNumeric(Value) Then

            Dim l_Value As Decimal
            l_Value = CType(Value, Decimal)

            If l_Value = 0 AndAlso Me._ZeroValue = eTextBoxZero.ZeroYesHide Then

                Return ""

            Else
                Dim i_TimeSpan As TimeSpan = TimeSpan.FromMinutes(l_Value)
                If Me._BoxFormat.Trim.Length > 0 Then
                    Return String.Format(Me._BoxFormat, i_TimeSpan)
                Else
                    Return Math.Floor(i_TimeSpan.TotalHours).ToString & ":" & i_TimeSpan.Minutes.ToString.PadLeft(2, "0"c)
                End If

            End If

        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Picks the text brush for integer cells. Only in ZeroYesGray mode does a numeric zero get the
    ''' grey brush; every other case keeps the event's ForeBrush, including any brush a CellFormat
    ''' handler set.
    ''' </summary>
    Private Function f_Get_ForeColor_Integer(ByVal e As CalreVo.Controls.VSFormatCellEventArgs, ByVal Value As String) As System.Drawing.Brush

        If Me._ZeroValue = eTextBoxZero.ZeroYesGray Then

            If IsNumeric(Value) Then

                Dim l_Value As Long
                l_Value = CType(Value, Long)
                If l_Value = 0 Then
                    Return Me._GrayBrush
                Else
                    Return e.ForeBrush
                End If

            Else
                Return e.ForeBrush
            End If

        Else
            Return e.ForeBrush
        End If

    End Function

    ''' <summary>
    ''' Decimal counterpart of f_Get_ForeColor_Integer; because it compares as a Decimal, 0.00
    ''' counts as zero.
    ''' </summary>
    Private Function f_Get_ForeColor_Decimal(ByVal e As CalreVo.Controls.VSFormatCellEventArgs, ByVal Value As String) As System.Drawing.Brush

        If Me._ZeroValue = eTextBoxZero.ZeroYesGray Then

            If IsNumeric(Value) Then

                Dim l_Value As Decimal
                l_Value = CType(Value, Decimal)
                If l_Value = 0 Then
                    Return Me._GrayBrush
                Else
                    Return e.ForeBrush
                End If

            Else
                Return e.ForeBrush
            End If

        Else
            Return e.ForeBrush
        End If

    End Function

    ''' <summary>
    ''' Minute values follow the decimal zero rule, so 0 minutes is greyed in ZeroYesGray mode.
    ''' </summary>
    Private Function f_Get_ForeColor_MinTimeSpan(ByVal e As CalreVo.Controls.VSFormatCellEventArgs, ByVal Value As String) As System.Drawing.Brush

        Return Me.f_Get_ForeColor_Decimal(e, Value)

    End Function

    ''' <summary>
    ''' Paints one cell's background, then its content. Nothing more is drawn when the column or the
    ''' event hides values. Otherwise the precedence is: DBNull marker (if enabled), then
    ''' handler-supplied NewText, then the kind-specific formatter. Subclasses may override it, and
    ''' it is shared by screen painting and printing.
    ''' </summary>
    Friend Overridable Sub f_DrawCell(ByVal g As Graphics, ByVal e As CalreVo.Controls.VSFormatCellEventArgs, ByVal p_CellBounds As Rectangle, ByVal p_CellValue As Object)

        g.FillRectangle(e.BackBrush, p_CellBounds)

        If Me._ValueVisible Then

            ' A CellFormat handler can hide a single cell's value while the column background is
            ' still painted.
            If Not e.ValueVisible Then Exit Sub

            If Me._DBNullVisible AndAlso IsDBNull(p_CellValue) Then

                g.DrawString("<DBNull>", e.TextFont, e.ForeBrush, p_CellBounds, Me._StringFormat)

            Else

                Dim l_TextAlignment As StringAlignment
                ' Saves the shared alignment before forcing centre, so the restore at the end
                ' leaves other cells unaffected.
                If e.Centered Then
                    l_TextAlignment = Me._StringFormat.Alignment
                    Me._StringFormat.Alignment = StringAlignment.Center
                End If

                If e.NewText <> String.Empty Then

                    g.DrawString(e.NewText, e.TextFont, e.ForeBrush, p_CellBounds, Me._StringFormat)

                Else

                    Select Case Me._ColumnType

                        Case eTextBoxColumnType.String

                            ' Draws the raw ToString text; a DBNull value draws as empty text
                            ' unless DBNullVisible caught it above.
                            g.DrawString(p_CellValue.ToString, e.TextFont, e.ForeBrush, p_CellBounds, Me._StringFormat)

                        Case eTextBoxColumnType.Text

                            ' Multi-line text shows only its first line, as returned by
                            ' StringTools.Get_1stLine, so rows stay one line high.
                            g.DrawString(StringTools.Get_1stLine(p_CellValue.ToString), e.TextFont, e.ForeBrush, p_CellBounds, Me._StringFormat)

                        Case eTextBoxColumnType.Integer

                            g.DrawString(Me.f_Format_Integer(p_CellValue.ToString), e.TextFont, Me.f_Get_ForeColor_Integer(e, p_CellValue.ToString), p_CellBounds, Me._StringFormat)

                        Case eTextBoxColumnType.Decimal, eTextBoxColumnType.Pourcent

                            g.DrawString(Me.f_Format_Decimal(p_CellValue.ToString), e.TextFont, Me.f_Get_ForeColor_Decimal(e, p_CellValue.ToString), p_CellBounds, Me._StringFormat)

                        Case eTextBoxColumnType.MinTimeSpan

                            g.DrawString(Me.f_Format_MinTimeSpan(p_CellValue.ToString), e.TextFont, Me.f_Get_ForeColor_MinTimeSpan(e, p_CellValue.ToString), p_CellBounds, Me._StringFormat)

                        Case eTextBoxColumnType.Date

                            g.DrawString(Me.f_Format_Date(p_CellValue.ToString), e.TextFont, e.ForeBrush, p_CellBounds, Me._StringFormat)

                        Case eTextBoxColumnType.Boolean

                            If Not Me._ImageLoaded Then Me.f_LoadBoolIcons()
                            Dim l_ImageRectangle As Rectangle
                            ' The 16x16 image is centred horizontally and aligned to the top of
                            ' the cell. For a 40 px wide cell at X = 100, the image is placed at X
                            ' = 112.
                            l_ImageRectangle = New Rectangle(p_CellBounds.X + (p_CellBounds.Width - 16) \ 2, p_CellBounds.Y, 16, 16)
                            Dim l_ImageIndex As Integer

                            ' String values "true" and "false" are matched without regard to case.
                            ' Other values go through Val and Math.Abs, so -1 (a common true
                            ' value) and 1 both give index 1, and 0 gives index 0.
                            If TypeOf p_CellValue Is String Then
                                Select Case CType(p_CellValue, String).ToLower
                                    Case "false"
                                        l_ImageIndex = 0
                                    Case "true"
                                        l_ImageIndex = 1
                                    Case Else
                                        l_ImageIndex = CInt(Math.Abs(Val(p_CellValue)))
                                End Select
                            Else
                                l_ImageIndex = CInt(Math.Abs(Val(p_CellValue)))
                            End If

                            ' A true value on the current row switches to the reverse check image,
                            ' keeping it visible against the selection colours.
                            If l_ImageIndex = 1 And e.RowState = eDataGridRowState.Current Then l_ImageIndex = 2
                            If Not Me._BoolImage(l_ImageIndex) Is Nothing Then
                                g.DrawImage(Me._BoolImage(l_ImageIndex), l_ImageRectangle)
                            End If

                    End Select

                End If

                ' The border is inset by one pixel on each side so it stays inside the cell's
                ' bounds.
                If e.ShowBorder AndAlso Not e.BorderPen Is Nothing Then g.DrawRectangle(e.BorderPen, New Rectangle(p_CellBounds.X + 1, p_CellBounds.Y + 1, p_CellBounds.Width - 2, p_CellBounds.Height - 2))
                If e.Centered Then
                    Me._StringFormat.Alignment = l_TextAlignment
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Prints the header text centred in black. It sets the caller's rectangle height to the
    ''' column's FontHeight through ByRef, so the caller can advance by that height.
    ''' </summary>
    Public Sub PrintHeader(ByVal g As Graphics, ByRef p_HeaderBounds As Rectangle, ByVal p_HeaderFont As Font)

        Dim l_HeaderBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(Drawing.Color.Black)
        Dim l_HeaderFormat As New System.Drawing.StringFormat
        Dim l_HeaderString As Object = Me.HeaderText
        p_HeaderBounds.Height = Me.FontHeight

        With l_HeaderFormat

            .Alignment = System.Drawing.StringAlignment.Center
            .LineAlignment = System.Drawing.StringAlignment.Center
            .Trimming = System.Drawing.StringTrimming.EllipsisCharacter
            .FormatFlags = Drawing.StringFormatFlags.NoWrap

        End With

        g.DrawString(l_HeaderString.ToString, p_HeaderFont, l_HeaderBrush, p_HeaderBounds, l_HeaderFormat)
        l_HeaderBrush.Dispose()
        l_HeaderFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Prints one cell on a white background with black text, using the same CellFormat hook as
    ''' Paint. The caller's rectangle height is set from the chosen font's height through ByRef.
    ''' When an ImageList image applies, only the image is printed, at its own width, with no text.
    ''' </summary>
    Public Sub PrintCell(ByVal g As Graphics, ByRef p_CellBounds As Rectangle, ByVal p_CellValue As Object, ByVal p_RowNum As Integer)

        Dim l_BackBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(Drawing.Color.White)
        Dim l_ForeBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(Drawing.Color.Black)
        Dim e As VSFormatCellEventArgs
        e = New VSFormatCellEventArgs(Me.VSDataGrid, Me._Table, Me._ColumnIndex, p_RowNum, Me.DataGridTableStyle.DataGrid.Font, l_BackBrush, l_ForeBrush)

        RaiseEvent CellFormat(Me, e)

        p_CellBounds.Height = CInt(e.TextFont.GetHeight(g))

        ' ImageIndex outside the ImageList's range draws nothing in this branch, neither image nor
        ' text.
        If Not Me._ImageList Is Nothing AndAlso Not IsDBNull(e.ImageIndex) Then

            If e.ImageIndex > -1 AndAlso e.ImageIndex < Me._ImageList.Images.Count Then

                Dim l_Image As Image
                l_Image = Me._ImageList.Images.Item(e.ImageIndex)
                Dim l_CellBounds As System.Drawing.Rectangle
                l_CellBounds = New System.Drawing.Rectangle(p_CellBounds.X, p_CellBounds.Y, l_Image.Size.Width, p_CellBounds.Height)
                g.DrawImage(l_Image, l_CellBounds)

            End If

        Else
            Me.f_DrawCell(g, e, p_CellBounds, p_CellValue)
        End If
        ' A font supplied by a CellFormat handler is disposed here after use, while the grid's own
        ' font is left alone.
        If e.TextFont IsNot Me.DataGridTableStyle.DataGrid.Font Then e.TextFont.Dispose()
        l_BackBrush.Dispose()
        l_ForeBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Editing only starts when the column's ReadOnly is False. The constructor sets it True, so by
    ''' default no edit box appears; the caller's read-only flag is replaced by False.
    ''' </summary>
    Protected Overrides Sub Edit(ByVal Source As System.Windows.Forms.CurrencyManager, ByVal Rownum As Integer, ByVal Bounds As System.Drawing.Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)

        If Not MyBase.ReadOnly Then
            MyBase.Edit(Source, Rownum, Bounds, False, InstantText, CellIsVisible)
        End If

    End Sub

    ''' <summary>
    ''' Does nothing here; subclasses can override it, since it is Overridable.
    ''' </summary>
    Friend Overridable Sub Refresh()
    End Sub

    ''' <summary>
    ''' Exposes the protected GetPreferredSize, for example for sizing columns to their content.
    ''' </summary>
    Public Function GetPrefSize(ByVal g As Graphics, ByVal p_string As String) As Size
        Return Me.GetPreferredSize(g, p_string)
    End Function

    ''' <summary>
    ''' Paints one on-screen cell. It raises CellFormat with the grid's brushes, reports column
    ''' movement, and then draws either an ImageList image followed by the background for the rest
    ''' of the cell, or the formatted value via f_DrawCell.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backbrush As System.Drawing.Brush, ByVal forebrush As System.Drawing.Brush, ByVal alignToRight As Boolean)

        Dim e As VSFormatCellEventArgs
        e = New VSFormatCellEventArgs(Me.VSDataGrid, Me._Table, Me._ColumnIndex, rowNum, Me.DataGridTableStyle.DataGrid.Font, backbrush, forebrush)

        RaiseEvent CellFormat(Me, e)

        'Deal with the resizing of the column
        If Me._Left <> bounds.X Then
            Me._Left = bounds.X
            RaiseEvent LocationChanged(Me, New VSGridColumnMovedEventArgs(Me._ColumnIndex, Me._ColumnIndex, bounds.X))
        Else
            Me._Left = bounds.X
        End If

        If Not Me._ImageList Is Nothing AndAlso Not IsDBNull(e.ImageIndex) Then

            If e.ImageIndex > -1 AndAlso e.ImageIndex < Me._ImageList.Images.Count Then

                Dim l_Image As Image
                l_Image = Me._ImageList.Images.Item(e.ImageIndex)
                Dim l_ImageBounds As System.Drawing.Rectangle
                l_ImageBounds = New System.Drawing.Rectangle(bounds.X, bounds.Y, l_Image.Size.Width, bounds.Height)
                g.FillRectangle(e.BackBrush, l_ImageBounds)
                g.DrawImage(l_Image, l_ImageBounds)
                ' The image's width is subtracted from the bounds, so only the rest of the cell
                ' gets the background fill; no value text is drawn next to the image.
                bounds.X = bounds.X + l_ImageBounds.Width
                bounds.Width = bounds.Width - l_ImageBounds.Width

            End If

            g.FillRectangle(e.BackBrush, bounds)

        Else

            f_DrawCell(g, e, bounds, Me.GetColumnValueAtRow(source, rowNum))

        End If
        ' Disposes a handler-created font after painting, as in PrintCell.
        If e.TextFont IsNot Me.DataGridTableStyle.DataGrid.Font Then e.TextFont.Dispose()

    End Sub

End Class
