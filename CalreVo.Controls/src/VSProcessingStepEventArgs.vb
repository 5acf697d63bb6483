''' <summary>
''' Carries one processing step's progress percentage and text to event handlers, plus a Cancel flag
''' that handlers may set and the raiser can read back after the event returns.
''' </summary>
Public Class VSProcessingStepEventArgs : Inherits EventArgs
    ' Variables privées de classe
    Private _StepText As String
    Private _StepPourcent As Integer
    Private _Cancel As Boolean
    ' Constructeur
    Public Sub New(ByVal StepPourcent As Integer, ByVal StepText As String)
        _StepPourcent = StepPourcent
        _StepText = StepText
        ' Each new instance starts uncancelled; only the Cancel setter changes this flag.
        _Cancel = False
    End Sub
    ' Accesseurs
    Public ReadOnly Property StepText() As String
        Get
            Return _StepText
        End Get
    End Property

    Public ReadOnly Property StepPourcent() As Integer
        Get
            Return _StepPourcent
        End Get
    End Property

    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property
End Class
