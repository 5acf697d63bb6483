Imports System.Globalization

''' <summary>
''' The program's texts in the language in use, read from My.Resources.MelsaRio. A key that the
''' resources lack gives the default text the code passes; %1..%n take the values that follow.
''' </summary>
Public Class claLocalisation

    Private _strLanguage As String

    ''' <summary>
    ''' p_strLanguage is the language saved in the preferences; Main applies it at start.
    ''' </summary>
    Public Sub New(ByVal p_strLanguage As String)
        _strLanguage = p_strLanguage
    End Sub

    ''' <summary>
    ''' Culture name of the language in use, such as fr-FR.
    ''' </summary>
    Public ReadOnly Property Language As String
        Get
            Return _strLanguage
        End Get
    End Property

    Public ReadOnly Property DateTimeInfo As DateTimeFormatInfo
        Get
            Return CultureInfo.CurrentCulture.DateTimeFormat
        End Get
    End Property

    ''' <summary>
    ''' Takes the language of the user interface as the one in use, and returns it.
    ''' </summary>
    Public Function ReadLanguage() As String
        _strLanguage = CultureInfo.CurrentUICulture.Name
        Return _strLanguage
    End Function

    ''' <summary>
    ''' p_Portee names the window the text belongs to; the keys are unique over the whole program.
    ''' </summary>
    Public Function GetText(ByVal p_Portee As Integer, ByVal p_strCle As String, ByVal p_strDefaut As String, ByVal ParamArray p_Valeurs() As Object) As String
        Dim strTexte As String = Nothing
        Try
            strTexte = My.Resources.MelsaRio.ResourceManager.GetString(p_strCle, CultureInfo.CurrentUICulture)
        Catch ex As Resources.MissingManifestResourceException
        End Try
        If String.IsNullOrEmpty(strTexte) Then strTexte = p_strDefaut
        If p_Valeurs IsNot Nothing Then
            For i As Integer = p_Valeurs.Length To 1 Step -1
                strTexte = strTexte.Replace("%" & i, CStr(p_Valeurs(i - 1)))
            Next
        End If
        Return strTexte
    End Function

End Class
