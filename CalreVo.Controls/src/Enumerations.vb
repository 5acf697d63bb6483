''' <summary>
''' Kinds of VSSplitButton: a plain button, a button with a drop-down arrow, or a scroll button.
''' </summary>
Public Enum eSplitButtonType
    SimpleButton
    SplitButton
    ScrollButton
End Enum

''' <summary>
''' What a VSDataGridTextBoxColumn shows and how it formats its cells.
''' </summary>
Public Enum eTextBoxColumnType
    [String]
    Text
    [Integer]
    [Decimal]
    Pourcent
    MinTimeSpan
    [Date]
    [Boolean]
End Enum

''' <summary>
''' How a zero is treated: shown, hidden, shown in gray, or refused on entry.
''' </summary>
Public Enum eTextBoxZero
    ZeroYes
    ZeroYesHide
    ZeroYesGray
    NonAutorise
End Enum

''' <summary>
''' Value held by a VSDateTimeBox. Heure is the French name of Time.
''' </summary>
Public Enum eDateTimeBoxDataType
    [Date]
    DateTime
    Time
    Heure = Time
End Enum

''' <summary>
''' Value held by a VSTextBox: free text or a whole number. iEntier is another name of Entier.
''' </summary>
Public Enum eTextBoxDataType
    Texte
    Entier
    iEntier = Entier
End Enum

''' <summary>
''' State of the row a grid cell belongs to.
''' </summary>
Public Enum eDataGridRowState
    Normal
    Selected
    Current
End Enum

Public Delegate Sub VSCancelEventHandler(ByVal sender As Object, ByVal e As VSCancelEventArgs)
Public Delegate Sub VSToolStripColorClickEventHandler(ByVal sender As Object, ByVal color As Color)
Public Delegate Sub VSFormatCellEventHandler(ByVal sender As Object, ByVal e As VSFormatCellEventArgs)
Public Delegate Sub VSGridColumnMovedEventHandler(ByVal sender As Object, ByVal e As VSGridColumnMovedEventArgs)
