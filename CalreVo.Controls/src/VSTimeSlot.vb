''' <summary>
''' A range of hours offered by the time list of a VSDateTimeBox. A new slot covers the whole day.
''' </summary>
Public Class VSTimeSlot
    Public FromTime As TimeSpan = TimeSpan.Zero
    Public ToTime As TimeSpan = New TimeSpan(23, 59, 0)
End Class
