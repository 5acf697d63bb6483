Imports System.ComponentModel

''' <summary>
''' The program's enumerations. A member's Description and DescriptionCourte name the MelsaRio.resx
''' keys of its long and short texts (claBag.getTextEnumeration).
''' </summary>
Public Module Enumerations

    Public Enum e_Logiciels
        <Description("_#0001")> Aucun = -1
        <Description("_#0002")> Prosper = 1
        <Description("_#0003")> ReflexClient = 2
        <Description("_#0004")> ReflexClient26 = 3
        <Description("_#0005")> DirectPlanning = 4
        <Description("_#0006"), Visibilite("Interne")> TFS = 5
    End Enum

    Public Enum e_ModeSaisie
        Creation
        Duplication
        Consultation
        Modification
        Suppression
    End Enum

    Public Enum e_Jours
        <Description("_#0007"), DescriptionCourte("_#0014")> Lundi = 1
        <Description("_#0008"), DescriptionCourte("_#0015")> Mardi = 2
        <Description("_#0009"), DescriptionCourte("_#0016")> Mercredi = 4
        <Description("_#0010"), DescriptionCourte("_#0017")> Jeudi = 8
        <Description("_#0011"), DescriptionCourte("_#0018")> Vendredi = 16
        <Description("_#0012"), DescriptionCourte("_#0019")> Samedi = 32
        <Description("_#0013"), DescriptionCourte("_#0020")> Dimanche = 64
    End Enum

    ''' <summary>
    ''' The journal's sections: the program's own events, and the backups of each configuration.
    ''' </summary>
    Public Enum e_SectionsLogs
        <Description("_#0021"), DescriptionCourte("_#0023")> Application = 1
        <Description("_#0022"), DescriptionCourte("_#0024")> Sauvegarde = 2
    End Enum

    ''' <summary>
    ''' Journal section an event goes to, by what it records.
    ''' </summary>
    Public Enum e_TypeJournal
        Application = e_SectionsLogs.Application
        Evolution = e_SectionsLogs.Sauvegarde
    End Enum

    ''' <summary>
    ''' Scope of a localised text: the whole program, or one window.
    ''' </summary>
    Public Enum e_sLoc
        Tous = 0
    End Enum

    Public Enum e_IdClasse
        frm_DetailConfiguration = 1
    End Enum

    ''' <summary>
    ''' The Visibilite attribute of an enumeration member, or "" when it has none.
    ''' </summary>
    Public Function GetVisibilite(ByVal p_Valeur As [Enum]) As String
        Dim oChamp As Reflection.FieldInfo = p_Valeur.GetType().GetField(p_Valeur.ToString())
        Dim oAttribut As VisibiliteAttribute = CType(Attribute.GetCustomAttribute(oChamp, GetType(VisibiliteAttribute)), VisibiliteAttribute)
        Return If(oAttribut Is Nothing, "", oAttribut.Visibilite)
    End Function

End Module
