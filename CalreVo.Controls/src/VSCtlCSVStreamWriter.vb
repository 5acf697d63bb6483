' Writes delimited text rows to a UTF-8 file and truncates any existing file when the writer is
' constructed. Callers build a row with AddValue or AddDate calls, which format each value into
' _Row. NewLine joins that row with the separator and writes it, and Close writes any pending row
' and releases the file. Numbers use a culture chosen at construction, so the decimal mark is a
' comma or a dot, while dates use fixed year-month-day patterns.
Imports System.Globalization
Imports System.IO

Public Class VSCtlCSVStreamWriter
    Private _Path As String
    ReadOnly Property Path()
        Get
            Return _Path
        End Get
    End Property
    Private _oSW As StreamWriter
    Private _Separator As String
    Property Separator() As String
        Get
            Return _Separator
        End Get
        Set(ByVal value As String)
            _Separator = value
        End Set
    End Property

    Private _CultureInfo As System.Globalization.CultureInfo

    Private _Row As List(Of String)

    Sub New(ByVal p_Path As String, ByVal p_Separator As String, ByVal p_DecimalPointIsComma As Boolean)

        f_Initialiser(p_Path, p_Separator)
        f_SetCommaAsDecimalPoint(p_DecimalPointIsComma)

    End Sub

    ''' <summary>
    ''' Picks the decimal mark from the separator: with ";" the value 10.5 is written as 10,5, and
    ''' with any other separator it is written as 10.5.
    ''' </summary>
    Sub New(ByVal p_Path As String, ByVal p_Separator As String)

        f_Initialiser(p_Path, p_Separator)

        If p_Separator = ";" Then
            f_SetCommaAsDecimalPoint(True)
        Else
            f_SetCommaAsDecimalPoint(False)
        End If

    End Sub

    Private Sub f_Initialiser(ByVal p_Path As String, ByVal p_Separator As String)
        _Path = p_Path
        _Separator = p_Separator
        ' Opening the writer here creates or overwrites the file, so construction throws if the
        ' path cannot be written.
        _oSW = New StreamWriter(p_Path, False, System.Text.Encoding.UTF8)

        _Row = New List(Of String)
    End Sub

    Private Sub f_SetCommaAsDecimalPoint(ByVal p_IsComma As Boolean)
        If p_IsComma Then
            _CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR") 'double as "10,5"
        Else
            _CultureInfo = System.Globalization.CultureInfo.InvariantCulture 'double as "10.5"
        End If
    End Sub

    ''' <summary>
    ''' Dispatches a boxed value to the typed overload by its runtime type. DBNull becomes an empty
    ''' cell, Byte and Int16 widen to Integer, and any other type goes through ToString and the
    ''' string quoting rules.
    ''' </summary>
    Sub AddValue(ByVal Value As Object)

        If IsDBNull(Value) Then
            _Row.Add("")
        ElseIf TypeOf (Value) Is Integer OrElse TypeOf (Value) Is Byte OrElse TypeOf (Value) Is Int16 Then
            AddValue(System.Convert.ToInt32(Value))
        ElseIf TypeOf (Value) Is Int64 Then
            AddValue(System.Convert.ToInt64(Value))
        ElseIf TypeOf (Value) Is Decimal Then
            AddValue(System.Convert.ToDecimal(Value))
        ElseIf TypeOf (Value) Is Double Then
            AddValue(System.Convert.ToDouble(Value))
        ElseIf TypeOf (Value) Is Boolean Then
            AddValue(System.Convert.ToBoolean(Value))
        ElseIf TypeOf (Value) Is DateTime Then
            AddValue(System.Convert.ToDateTime(Value))
        Else
            AddValue(Value.ToString)
        End If

    End Sub
    Sub AddValue(ByVal Value As Integer)
        _Row.Add(Value.ToString)
    End Sub
    Sub AddValue(ByVal Value As Long)
        _Row.Add(Value.ToString)
    End Sub
    Sub AddValue(ByVal Value As Decimal)
        ' Goes through the string overload, so a number is quoted when its decimal mark equals the
        ' separator: with separator "," and a comma culture, 10.5 becomes "10,5" in quotes.
        AddValue(Value.ToString(_CultureInfo))
    End Sub
    Sub AddValue(ByVal Value As Double)
        AddValue(Value.ToString(_CultureInfo))
    End Sub
    Sub AddValue(ByVal Value As Boolean)
        _Row.Add(Value.ToString)
    End Sub
    Sub AddValue(ByVal Value As DateTime)
        ' DateTime values always keep the time part; AddDate with False writes only the date.
        AddDate(Value, True)
    End Sub
    Sub AddDate(ByVal Value As DateTime, ByVal p_DateAndTime As Boolean)
        If p_DateAndTime Then
            _Row.Add(Value.ToString("yyyy-MM-dd HH:mm:ss"))
        Else
            _Row.Add(Value.ToString("yyyy-MM-dd"))
        End If
    End Sub
    Sub AddValue(ByVal Value As String)

        ' A value containing the separator or a line break, or starting with a quote, is quoted,
        ' with inner quotes doubled: a"b;c becomes "a""b;c".
        If Value.Contains(_Separator) OrElse Value.Contains(vbLf) OrElse Value.Contains(vbCr) OrElse (Value.StartsWith(Chr(34)) AndAlso Value.StartsWith(Chr(34))) Then
            _Row.Add(Chr(34) & Value.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
        Else
            _Row.Add(Value)
        End If

    End Sub
    ''' <summary>
    ''' An empty row writes no line, so two NewLine calls with no values between them produce no
    ''' blank line.
    ''' </summary>
    Sub NewLine()

        If Not _oSW Is Nothing AndAlso _Row.Count > 0 Then
            _oSW.WriteLine(String.Join(_Separator, _Row.ToArray))
        End If
        _Row.Clear()

    End Sub
    ''' <summary>
    ''' Writes a still-pending row first, so the last row needs no NewLine of its own; afterwards
    ''' the writer is Nothing and NewLine writes nothing.
    ''' </summary>
    Sub Close()
        If _Row.Count > 0 Then
            NewLine()
        End If

        If Not _oSW Is Nothing Then
            _oSW.Close()
            _oSW.Dispose()
            _oSW = Nothing
        End If
    End Sub

End Class
