''' <summary>
''' Declares a type with no members, state or behavior.
''' </summary>
Public Class claFichierConfiguration

End Class
