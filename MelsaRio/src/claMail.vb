Imports System.Net.Mail
Imports System.Text.RegularExpressions

''' <summary>
''' A mail built from a template of the Mails folder beside the program. In a template, [[field]]
''' and [[table.field]] take the values of GetValeur and GetValeurChamp, and [[IF TEST]]...[[ENDIF]]
''' is kept only when TestCondition(TEST) is True ("!TEST" is its negation).
''' </summary>
Public Class claMail

    Protected _oBag As claBag
    Private _strMessage As String = ""
    Private _blnHtml As Boolean
    Private _strAdresseExpediteur As String = ""
    Private _strDestinataireA As String = ""
    Private _strServeurSMTP As String = ""
    Private _intPortServeurSMTP As Integer = 25
    Private _strObjet As String = ""

    Public Sub New(ByRef p_oBag As claBag)
        _oBag = p_oBag
    End Sub

    Public Property AdresseExpediteur As String
        Get
            Return _strAdresseExpediteur
        End Get
        Set(value As String)
            _strAdresseExpediteur = value
        End Set
    End Property

    Public Property DestinataireA As String
        Get
            Return _strDestinataireA
        End Get
        Set(value As String)
            _strDestinataireA = value
        End Set
    End Property

    Public Property ServeurSMTP As String
        Get
            Return _strServeurSMTP
        End Get
        Set(value As String)
            _strServeurSMTP = value
        End Set
    End Property

    Public Property PortServeurSMTP As Integer
        Get
            Return _intPortServeurSMTP
        End Get
        Set(value As Integer)
            _intPortServeurSMTP = value
        End Set
    End Property

    Public Property Objet As String
        Get
            Return _strObjet
        End Get
        Set(value As String)
            _strObjet = value
        End Set
    End Property

    Friend Overridable Function GetValeur(ByVal p_strChamp As Object) As String
        Return ""
    End Function

    Friend Overridable Function GetValeurChamp(ByVal p_strTable As Object, ByVal p_strChamp As Object) As Object
        Return ""
    End Function

    Friend Overridable Function TestCondition(ByVal p_Test As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Loads template p_strNom (Mails\p_strNom.html) and fills it; p_blnHtml sends it as HTML.
    ''' Returns False when the template cannot be read.
    ''' </summary>
    Public Function ChargeMessage(ByVal p_strNom As String, ByVal p_blnHtml As Boolean) As Boolean
        Dim strModele As String
        Try
            strModele = IO.File.ReadAllText(IO.Path.GetDirectoryName(GetType(claMail).Assembly.Location) & "\Mails\" & p_strNom & ".html")
        Catch ex As Exception
            Return False
        End Try
        _blnHtml = p_blnHtml
        strModele = Regex.Replace(strModele, "\[\[IF (!?\w+)\]\](.*?)\[\[ENDIF\]\]",
                                  Function(m) If(TestCondition(m.Groups(1).Value), m.Groups(2).Value, ""), RegexOptions.Singleline)
        _strMessage = Regex.Replace(strModele, "\[\[(\w+)(?:\.(\w+))?\]\]", AddressOf f_Valeur)
        Return True
    End Function

    Private Function f_Valeur(ByVal p_Match As Match) As String
        Dim strValeur As String
        If p_Match.Groups(2).Success Then
            strValeur = CStr(GetValeurChamp(p_Match.Groups(1).Value, p_Match.Groups(2).Value))
        Else
            strValeur = GetValeur(p_Match.Groups(1).Value)
        End If
        If strValeur Is Nothing Then strValeur = ""
        Return If(_blnHtml, Net.WebUtility.HtmlEncode(strValeur), strValeur)
    End Function

    ''' <summary>
    ''' Sends the message to each address of DestinataireA (separated by ; or ,) through
    ''' ServeurSMTP:PortServeurSMTP. Returns False when the server refuses it or cannot be reached.
    ''' </summary>
    Public Function EnvoieMail() As Boolean
        Try
            Using oMessage As New MailMessage()
                oMessage.From = New MailAddress(AdresseExpediteur)
                For Each strAdresse As String In DestinataireA.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    oMessage.To.Add(strAdresse.Trim)
                Next
                oMessage.Subject = Objet
                oMessage.Body = _strMessage
                oMessage.IsBodyHtml = _blnHtml
                Using oClient As New SmtpClient(ServeurSMTP, PortServeurSMTP)
                    oClient.Timeout = 30000
                    oClient.Send(oMessage)
                End Using
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
