' Checks e-mail text typed into a VSTextBox-derived box before it is stored. Both overrides end in
' the two-argument one, which tests the text against a case-insensitive pattern and signals a
' rejection with a message box or a salmon background. Accepted text resets the colour and is
' copied into BoxText and TextBox1, and LbtnEnabled is turned on only for non-blank matching text.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Public Class VSEmailTextBox
    Inherits VSTextBox
    Public Sub New()
        MyBase.New()
        _ShowMessageBoxOnError = True
    End Sub
    <Category("Box"), DefaultValue(True), _
Description("indique si un messagebox doit etre affiché en cas d'erreur de saisie.")> _
    Public Property ShowMessageBoxOnError() As Boolean
        Get
            Return _ShowMessageBoxOnError
        End Get
        Set(ByVal value As Boolean)
            _ShowMessageBoxOnError = value
        End Set
    End Property
    Private _ShowMessageBoxOnError As Boolean
#Region "Messages utilisateur"
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_IncorrectEmail() As String
        Get
            Return _Msg_IncorrectEmail
        End Get
        Set(ByVal value As String)
            _Msg_IncorrectEmail = value
        End Set
    End Property
    ''' <summary>
    ''' Shared, so setting it through Msg_IncorrectEmail changes the message for every instance.
    ''' </summary>
    Private Shared _Msg_IncorrectEmail As String = "Adresse email incorrecte."
#End Region
    Protected Overrides Function f_Valider_Saisie(ByVal p_Text As String) As Boolean
        ' Passes Nothing as the value, so a caller of this overload never receives the accepted
        ' text.
        Return f_Valider_Saisie(p_Text, Nothing)
    End Function
    Protected Overrides Function f_Valider_Saisie(ByVal p_Text As String, ByRef p_Value As Object) As Boolean
        Dim regex As New Regex("^[a-z0-9_.-]+@[a-z0-9.-]{2,}\.[a-z]{2,}$", RegexOptions.IgnoreCase)
        ' Blank or whitespace-only text skips the pattern and is still accepted, with LbtnEnabled
        ' off.
        If p_Text.Trim.Length > 0 Then
            '1- vérifier la syntaxe
            If Not regex.IsMatch(p_Text) Then
                TextBox1.Select(0, TextBox1.Text.Length)
                If _ShowMessageBoxOnError Then
                    MsgBox(_Msg_IncorrectEmail, MsgBoxStyle.Exclamation, LabelText)
                Else
                    TextBox1.Select(0, TextBox1.Text.Length)
                    BoxBackColor = Color.LightSalmon
                End If
                LbtnEnabled = False
                Return False
            Else
                LbtnEnabled = True
            End If
        Else
            LbtnEnabled = False
        End If
        BoxBackColor = SystemColors.Window
        ' Unchanged text returns early without setting p_Value or rewriting the inner box.
        If BoxText = p_Text Then Return True
        BoxText = p_Text
        MyBase.TextBox1.Text = BoxText
        p_Value = p_Text
        Return True
    End Function

End Class
