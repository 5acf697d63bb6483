' Gives the journal its section names by turning each integer into an e_SectionsLogs value and
' asking the bag for its text. getNomSectionCourt passes True to get the short form. The bag given
' to the constructor is used for every lookup.
Imports CalreVo.Kernel

Public Class claJournalVsDataBackup

    Inherits claJournal

    <DefinitionLog("Sections")> Private _eSections As Enumerations.e_SectionsLogs

    Private _oBag As claBag

    Public Sub New(ByRef p_obag As claBag)
        _oBag = p_obag
    End Sub

    Public Overrides Function getNomSection(p_ValEnum As Integer) As String
        Dim eSection As Enumerations.e_SectionsLogs

        eSection = CType(p_ValEnum, Enumerations.e_SectionsLogs)
        Return _oBag.getTextEnumeration(eSection)
    End Function

    Public Overrides Function getNomSectionCourt(p_ValEnum As Integer) As String
        Dim eSection As Enumerations.e_SectionsLogs
        eSection = CType(p_ValEnum, Enumerations.e_SectionsLogs)
        Return _oBag.getTextEnumeration(eSection, True)
    End Function

End Class
