''' <summary>
''' A range of hours offered by the time list of a VSDateTimeBox. A new slot covers the whole day.
''' </summary>
Public Class VSTimeSlot
    Public FromTime As TimeSpan = TimeSpan.Zero
    Public ToTime As TimeSpan = New TimeSpan(23, 59, 0)

    Public Sub New()
    End Sub

    Public Sub New(ByVal p_FromTime As TimeSpan, ByVal p_ToTime As TimeSpan)
        FromTime = p_FromTime
        ToTime = p_ToTime
    End Sub
End Class
