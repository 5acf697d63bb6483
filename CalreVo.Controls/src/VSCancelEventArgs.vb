' Carries a cancel flag with an arbitrary read-only Value, which the parameterless constructor
' leaves as Nothing.
Imports System.ComponentModel

Public Class VSCancelEventArgs
    Inherits CancelEventArgs

    Dim _Value As Object

    Public Sub New()
        MyBase.New()
    End Sub


    Sub New(ByVal Cancel As Boolean, ByVal Value As Object)
        MyBase.New(Cancel)
        _Value = Value
    End Sub

    Public ReadOnly Property Value() As Object
        Get
            Value = _Value
        End Get
    End Property


End Class
