Imports System.Globalization
Imports System.IO
Imports System.Reflection

''' <summary>
''' Combo of the program's languages, keyed by culture name: the neutral language of the program
''' and each culture that has a folder of satellite resources beside it.
''' </summary>
Public Class VSLanguageBox
    Inherits VSComboBox

    ''' <summary>
    ''' Lists the languages and selects p_Language, or the first one when it is not listed.
    ''' </summary>
    Public Sub Fill(ByVal p_Language As String)
        Dim l_Assembly As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
        Dim l_Folder As String = Path.GetDirectoryName(l_Assembly.Location)
        Dim l_Satellite As String = l_Assembly.GetName().Name & ".resources.dll"
        Dim l_Neutral As Resources.NeutralResourcesLanguageAttribute = CType(Attribute.GetCustomAttribute(l_Assembly, GetType(Resources.NeutralResourcesLanguageAttribute)), Resources.NeutralResourcesLanguageAttribute)
        Dim l_Names As New List(Of String)
        l_Names.Add(If(l_Neutral Is Nothing, "fr-FR", l_Neutral.CultureName))
        For Each l_Dir As String In Directory.GetDirectories(l_Folder)
            If File.Exists(Path.Combine(l_Dir, l_Satellite)) Then l_Names.Add(Path.GetFileName(l_Dir))
        Next

        ClearKeys()
        For Each l_Name As String In l_Names
            Try
                Dim l_Culture As CultureInfo = CultureInfo.GetCultureInfo(l_Name)
                AddKey(l_Culture.NativeName, l_Culture.Name)
            Catch ex As CultureNotFoundException
            End Try
        Next
        Dim l_Key As Object = p_Language
        SelectKey(l_Key)
    End Sub

End Class
