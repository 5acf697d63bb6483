' Turns a menu item into two side-by-side zones so the user can pick one of two choices within a
' single item. On each paint the item first measures both zone texts to share one maximum size. It
' then draws the right zone against its full width and the left zone in the space left of it. A
' mouse press records which zone was hit, and the zones later read that index to pick their
' highlight.
Imports System.Drawing
Imports System.Windows.Forms

Public Class VSToolStripAreaMenuItem : Inherits ToolStripMenuItem
    ''' <summary>
    ''' Upper bound 1: exactly two zones, index 0 on the left and 1 on the right.
    ''' </summary>
    Private _Area(1) As VSToolStripArea
    Private _AreaIndex As Byte = 0
    Private _DefaultIndex As Byte = 0
    Private _MaxTextWidth As Integer
    Private _MaxTextHeight As Integer
    Public Sub New()
        MyBase.New()
        For i As Integer = 0 To _Area.GetUpperBound(0)
            _Area(i) = New VSToolStripArea(Me, i)
        Next
    End Sub
#Region " Propriétés "
    Public Property Area() As VSToolStripArea()
        Get
            Return _Area
        End Get
        Set(ByVal value As VSToolStripArea())
            _Area = value
        End Set
    End Property
    Public Property AreaIndex() As Byte
        Get
            Return _AreaIndex
        End Get
        Set(ByVal value As Byte)
            ' Any non-zero value is stored as 1, so the index always names one of the two zones.
            _AreaIndex = CByte(IIf(value = 0, 0, 1))
        End Set
    End Property
    Public Property DefaultIndex() As Byte
        Get
            Return _DefaultIndex
        End Get
        Set(ByVal value As Byte)
            _DefaultIndex = CByte(IIf(value = 0, 0, 1))
        End Set
    End Property
    Friend ReadOnly Property MaxTextWidth() As Integer
        Get
            Return _MaxTextWidth
        End Get
    End Property
    Friend ReadOnly Property MaxTextHeight() As Integer
        Get
            Return _MaxTextHeight
        End Get
    End Property
#End Region
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
        _MaxTextWidth = 0
        _MaxTextHeight = 0
        Dim l_TextSize As Drawing.SizeF
        For i As Integer = 0 To _Area.GetUpperBound(0)
            l_TextSize = pe.Graphics.MeasureString(_Area(i).Text, Me.Font)
            _MaxTextWidth = CInt(Math.Max(_MaxTextWidth, l_TextSize.Width))
            _MaxTextHeight = CInt(Math.Max(_MaxTextHeight, l_TextSize.Height))
        Next

        ' Zone 1 must be drawn first: zone 0's width is zone 1's left edge minus a 5-pixel gap.
        _Area(1).Draw(pe.Graphics, Me.Size)
        _Area(0).Draw(pe.Graphics, New Size(_Area(1).Bounds.X - 5, Me.Height))
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.DesignMode Then Exit Sub
        MyBase.OnMouseDown(e)
        ' An unchecked item restarts from the default zone, and a press outside both zones keeps
        ' that index.
        If Not Me.Checked Then
            Me._AreaIndex = Me._DefaultIndex
        End If
        For i As Integer = 0 To _Area.GetUpperBound(0)
            ' The bounds come from the last Draw, so hit-testing relies on at least one paint
            ' having happened.
            If _Area(i).Bounds.Contains(e.X, e.Y) Then
                Me._AreaIndex = CByte(i)
                Exit For
            End If
        Next
    End Sub
End Class
