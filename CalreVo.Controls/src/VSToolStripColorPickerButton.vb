' Offers a drop-down of colour swatches built from a list and reports the chosen colour through
' the ColorClick event. The colours and the layout settings must be set before
' InitializeColorPicker is called. That call builds a fresh drop-down, one swatch per listed
' colour, and later changes to the list show only after it is called again. Each swatch click
' reaches Item_Click, which raises ColorClick with this button and the swatch's colour.
Imports System.Collections.Generic
Imports System.Windows.Forms

Public Class VSToolStripColorPickerButton : Inherits System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents _DropDownControl As ToolStripDropDown
    ''' <summary>
    ''' Hidden from the designer and not serialized, so the colours have to be filled in code.
    ''' </summary>
    Private _Colors As List(Of Color)
    Private _IsHorizontal As Boolean
    Private _RowCount As Integer
    Private _ColumnCount As Integer
    Public Event ColorClick As VSToolStripColorClickEventHandler
    Public Sub New()
        _Colors = New List(Of Color)
        _IsHorizontal = False
        _RowCount = 1
        _ColumnCount = 1
    End Sub
#Region " Propriétés "
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Colors() As List(Of Color)
        Get
            Return _Colors
        End Get
        Set(ByVal value As List(Of Color))
            _Colors = value
        End Set
    End Property
    <System.ComponentModel.Category("Color Picker")> _
    <System.ComponentModel.DefaultValue(False)> _
    <System.ComponentModel.Description("L'affichage des items sera horizontal.")> _
    Public Property IsHorizontal() As Boolean
        Get
            Return _IsHorizontal
        End Get
        Set(ByVal value As Boolean)
            _IsHorizontal = value
        End Set
    End Property
    <System.ComponentModel.Category("Color Picker")> _
    <System.ComponentModel.DefaultValue(1)> _
    <System.ComponentModel.Description("Nombre de lignes si l'affichage est horizontal.")> _
    Public Property RowCount() As Integer
        Get
            Return _RowCount
        End Get
        Set(ByVal value As Integer)
            _RowCount = value
        End Set
    End Property
    <System.ComponentModel.Category("Color Picker")> _
    <System.ComponentModel.DefaultValue(1)> _
    <System.ComponentModel.Description("Nombre de colonnes si l'affichage est vertical.")> _
    Public Property ColumnCount() As Integer
        Get
            Return _ColumnCount
        End Get
        Set(ByVal value As Integer)
            _ColumnCount = value
        End Set
    End Property
#End Region
    Public Sub InitializeColorPicker()
        ' The drop-down of a previous call is released with its swatches.
        If _DropDownControl IsNot Nothing Then _DropDownControl.Dispose()
        _DropDownControl = New Windows.Forms.ToolStripDropDown()
        ' Horizontal with fewer than 2 rows gives a single horizontal strip. With 2 or more it
        ' gives a table with that many rows that grows by columns; the vertical case mirrors this
        ' with columns and rows. For example, with ColumnCount 4 the table has four columns and
        ' adds rows as colours are added.
        If _IsHorizontal Then
            If _RowCount < 2 Then
                _DropDownControl.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow
            Else
                _DropDownControl.LayoutStyle = ToolStripLayoutStyle.Table
                Dim settings As TableLayoutSettings = CType(_DropDownControl.LayoutSettings, TableLayoutSettings)
                settings.GrowStyle = TableLayoutPanelGrowStyle.AddColumns
                settings.RowCount = _RowCount
            End If
        Else
            If _ColumnCount < 2 Then
                _DropDownControl.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow
            Else
                _DropDownControl.LayoutStyle = ToolStripLayoutStyle.Table
                Dim settings As TableLayoutSettings = CType(_DropDownControl.LayoutSettings, TableLayoutSettings)
                settings.GrowStyle = TableLayoutPanelGrowStyle.AddRows
                settings.ColumnCount = _ColumnCount
            End If
        End If

        For Each c As Color In _Colors
            Dim item As New VSToolStripColorPickerItem(c)
            ' Each swatch is wired to Item_Click, which casts the sender back to a picker item to
            ' read its colour.
            AddHandler item.Click, AddressOf Item_Click
            _DropDownControl.Items.Add(item)
        Next

        ' Assigning the drop-down last means the button only shows it once all the swatches are in
        ' place.
        Me.DropDown = _DropDownControl
    End Sub

    Private Sub Item_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent ColorClick(Me, (CType(sender, VSToolStripColorPickerItem)).ItemColor)
    End Sub
End Class
