' A split button that shows the chosen color as a small swatch image and offers a context menu of
' colors to pick from. Callers register entries with AddColor, AddDefaultColorItem and
' AddCustomColorItem; BuildDropDownList then turns them into menu items. Setting SelectedColorARGB
' redraws the swatch and rebuilds the menu, so the check marks follow the selection. A selected
' value of 0 stands for the default color. Menu clicks feed back through the selection and raise
' ColorClick or CustomColorClick; BindData ties SelectedColorARGB to a data source and maps DBNull
' to 0.
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class VSColorSplitButton
    Inherits VSSplitButton

    Public Delegate Sub VSColorSplitButtonEventHandler(ByVal sender As Object, ByVal e As VSColorSplitButtonEventArgs)

#Region " Constructeur / Destructeur "

    Public Sub New()
        ' Replaces the menu created by the field initializer and attaches it as the control's
        ' context menu, so the items built in BuildDropDownList are the ones the user sees.
        _menu = New ContextMenuStrip
        Me.ContextMenuStrip = _menu
    End Sub

    ''' <summary>
    ''' Detaches each Click handler using the same item kinds BuildDropDownList used to attach it.
    ''' The TypeOf test skips separators, which have no handler.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            For Each Item As ToolStripItem In _menu.Items
                If TypeOf Item Is VSToolStripColorMenuItem Then
                    If CType(Item, VSToolStripColorMenuItem).IsDefaultItem Then
                        Try
                            RemoveHandler Item.Click, AddressOf Item_DefaultColor_Click
                        Catch ex As Exception

                        End Try
                    ElseIf CType(Item, VSToolStripColorMenuItem).IsCustomItem Then
                        Try
                            RemoveHandler Item.Click, AddressOf Item_CustomColor_Click
                        Catch ex As Exception

                        End Try
                    Else

                        Try
                            RemoveHandler Item.Click, AddressOf Item_Click

                        Catch ex As Exception

                        End Try
                    End If
                End If

            Next
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Contenu "

    ''' <summary>
    ''' Keys are ARGB integers and values are menu labels, so a color can appear only once in the
    ''' menu.
    ''' </summary>
    Private _ColorList As New System.Collections.Generic.Dictionary(Of Integer, String)
    Private _DefaultColor As Color = Color.White
    ''' <summary>
    ''' The value 0 is reserved to mean "use the default color" in the setter, in BuildDropDownList
    ''' and in the binding Format handler.
    ''' </summary>
    Private _SelectedColorARGB As Integer = Color.White.ToArgb()
    Private _DefaultColorItemVisible As Boolean = False
    Private _DefaultColorItemText As String = ""
    Private _CustomColorItemVisible As Boolean = False
    Private _CustomColorItemText As String = ""
    Private _menu As New ContextMenuStrip

#End Region

#Region " Propriétés "

    Public ReadOnly Property ColorList() As System.Collections.Generic.Dictionary(Of Integer, String)
        Get
            Return _ColorList
        End Get
    End Property

    <Category("Appearance")> _
    <Description("Obtient la couleur par défaut")> _
    Public ReadOnly Property DefaultColor() As Color
        Get
            Return _DefaultColor
        End Get
    End Property

    <Category("Appearance")> _
    <Description("Obtient ou définit la couleur sélectionnée")> _
    <DefaultValue(GetType(Color), "255, 255, 255, 255")> _
    Public Property SelectedColor() As Color
        Get
            ' For the default selection this returns Color.FromArgb(0), not _DefaultColor; only
            ' the swatch and the menu treat 0 as the default.
            Return Color.FromArgb(_SelectedColorARGB)
        End Get
        Set(ByVal value As Color)
            Me.SelectedColorARGB = value.ToArgb
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Obtient ou définit la couleur sélectionnée (sous forme d'entier")> _
    <DefaultValue(-1)> _
    <Bindable(True)> _
    Public Property SelectedColorARGB() As Integer
        Get
            Return _SelectedColorARGB
        End Get
        Set(ByVal value As Integer)
            ' Example: value 0 paints the swatch with _DefaultColor. Color.Red.ToArgb paints it
            ' red. In both cases the menu is rebuilt so the matching item is checked.
            _SelectedColorARGB = value
            If Me.Image IsNot Nothing Then Me.Image.Dispose()
            If value = 0 Then
                Me.Image = f_Creer_Bitmap_Couleur(_DefaultColor)
            Else
                Me.Image = f_Creer_Bitmap_Couleur(Color.FromArgb(_SelectedColorARGB))
            End If
            Me.Refresh()
            BuildDropDownList()
        End Set
    End Property

#End Region

#Region " Evènements "

    Public Event ColorClick As VSColorSplitButtonEventHandler
    Public Event CustomColorClick As VSColorSplitButtonEventHandler

#End Region

#Region " Fonctions privées "

    ''' <summary>
    ''' Draws a 16x16 bitmap and fills a 15x15 square from the origin with the given color, leaving
    ''' the last row and column unfilled. The Graphics object is disposed inside the Using block,
    ''' after Flush.
    ''' </summary>
    Private Function f_Creer_Bitmap_Couleur(ByVal p_Color As Drawing.Color) As System.Drawing.Image
        Dim l_Bitmap As Drawing.Image
        Dim l_Couleur = Drawing.Color.FromArgb(255, p_Color.R, p_Color.G, p_Color.B)
        l_Bitmap = New Drawing.Bitmap(16, 16)
        Dim l_Graphics As Drawing.Graphics = Drawing.Graphics.FromImage(l_Bitmap)
        Using brush As New Drawing.SolidBrush(p_Color)
            l_Graphics.FillRectangle(brush, New Drawing.Rectangle(0, 0, 15, 15))
            l_Graphics.Flush()
            l_Graphics.Dispose()
        End Using
        Return l_Bitmap
    End Function

#End Region

#Region " Méthodes publiques "

    Public Overrides Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        ' Binds to SelectedColorARGB, so data changes go through its setter and redraw the swatch
        ' and rebuild the menu.
        _BindData = New Windows.Forms.Binding("SelectedColorARGB", CType(DataSource, Object), DataMember)
        Me.DataBindings.Add(_BindData)
        AddHandler _BindData.Format, AddressOf OnBindingFormat_Integer
        AddHandler _BindData.Parse, AddressOf OnBindingParse_Integer
    End Sub

    Public Sub ClearDropDownList()
        ' The default and custom entries keep their flags, so they come back on the next
        ' BuildDropDownList even though the color list is empty.
        _menu.Items.Clear()
        _ColorList.Clear()
    End Sub

    Public Sub AddColor(ByVal p_color As Color, ByVal p_LabelText As String)
        AddColor(p_color.ToArgb, p_LabelText)
    End Sub

    Public Sub AddColor(ByVal p_colorARGB As Integer, ByVal p_LabelText As String)
        ' A repeated ARGB value is ignored and the first label is kept. Nothing is shown until
        ' BuildDropDownList runs.
        If Not _ColorList.ContainsKey(p_colorARGB) Then
            _ColorList.Add(p_colorARGB, p_LabelText)
        End If
    End Sub

    ''' <summary>
    ''' Only records the color and label. The entry appears at the next rebuild, and selecting it
    ''' later sets the selection to 0, not to this color.
    ''' </summary>
    Public Sub AddDefaultColorItem(ByVal p_color As Color, ByVal p_LabelText As String)
        _DefaultColor = p_color
        _DefaultColorItemVisible = True
        _DefaultColorItemText = p_LabelText
    End Sub

    Public Sub AddDefaultColorItem(ByVal p_colorARGB As Integer, ByVal p_LabelText As String)
        AddDefaultColorItem(Color.FromArgb(p_colorARGB), p_LabelText)
    End Sub

    Public Sub AddCustomColorItem(ByVal p_LabelText As String)
        _CustomColorItemVisible = True
        _CustomColorItemText = p_LabelText
    End Sub

    ''' <summary>
    ''' Builds the menu in this order: default item and separator, then the listed colors, then a
    ''' separator and the custom item. Example: if the selection is red and red is listed, the red
    ''' item is checked and the custom item shows white. If the selection matches no item, the
    ''' custom item shows the selected color and is checked instead.
    ''' </summary>
    Public Sub BuildDropDownList()
        Dim l_ToolStripItem As VSToolStripColorMenuItem
        Dim l_ColorFound As Boolean = False
        ' Existing items are disposed from the end before the collection is cleared, so no stale
        ' items remain.
        For i As Integer = _menu.Items.Count - 1 To 0 Step -1
            _menu.Items(i).Dispose()
        Next
        _menu.Items.Clear()

        If _DefaultColorItemVisible Then
            l_ToolStripItem = New VSToolStripColorMenuItem(_DefaultColor)
            ' A selection of 0 checks the default item. If no default item is shown, l_ColorFound
            ' stays False, and the custom item, when present, shows Color.FromArgb(0).
            If _SelectedColorARGB = 0 Then
                l_ToolStripItem.Checked = True
                l_ColorFound = True
            End If
            l_ToolStripItem.Text = _DefaultColorItemText
            l_ToolStripItem.IsDefaultItem = True
            AddHandler l_ToolStripItem.Click, AddressOf Item_DefaultColor_Click
            _menu.Items.Add(l_ToolStripItem)
            _menu.Items.Add(New ToolStripSeparator)
        End If

        For Each l_ColorItem As KeyValuePair(Of Integer, String) In _ColorList
            l_ToolStripItem = New VSToolStripColorMenuItem(Color.FromArgb(l_ColorItem.Key))
            l_ToolStripItem.Text = l_ColorItem.Value
            If l_ColorItem.Key = _SelectedColorARGB Then
                l_ToolStripItem.Checked = True
                l_ColorFound = True
            End If
            AddHandler l_ToolStripItem.Click, AddressOf Item_Click
            _menu.Items.Add(l_ToolStripItem)
        Next

        If _CustomColorItemVisible Then
            _menu.Items.Add(New ToolStripSeparator)

            If Not l_ColorFound Then
                l_ToolStripItem = New VSToolStripColorMenuItem(Me.SelectedColor)
                l_ToolStripItem.Checked = True
            Else
                l_ToolStripItem = New VSToolStripColorMenuItem(Color.White)
            End If
            l_ToolStripItem.Text = _CustomColorItemText
            l_ToolStripItem.IsCustomItem = True
            AddHandler l_ToolStripItem.Click, AddressOf Item_CustomColor_Click
            _menu.Items.Add(l_ToolStripItem)
        End If
    End Sub

    Private Sub OnBindingFormat_Integer(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' A DBNull value becomes 0, so an empty field shows the default color.
        If IsDBNull(cevent.Value) Then cevent.Value = 0
    End Sub

    Private Sub OnBindingParse_Integer(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
    End Sub


#End Region

#Region " Evènements internes "

    Private Sub Item_DefaultColor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Sets the field directly instead of using the property setter, then repeats the setter's
        ' redraw and rebuild steps itself. The event carries _DefaultColor with IsDefault True.
        _SelectedColorARGB = 0
        Me.Image = f_Creer_Bitmap_Couleur(_DefaultColor)
        Me.Refresh()
        BuildDropDownList()
        Dim evt As New VSColorSplitButtonEventArgs(_DefaultColor, True)
        RaiseEvent ColorClick(Me, evt)
    End Sub

    Private Sub Item_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sender is the clicked menu item. Assigning through SelectedColor redraws the swatch
        ' and rebuilds the menu before ColorClick is raised.
        Me.SelectedColor = DirectCast(sender, VSToolStripColorMenuItem).ItemColor
        Dim evt As New VSColorSplitButtonEventArgs(Me.SelectedColor, False)
        RaiseEvent ColorClick(Me, evt)
    End Sub

    Private Sub Item_CustomColor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Subscribers receive the current color. They can replace evt.Color or set Cancel to True.
        ' Unless canceled, whatever Color holds afterwards is applied, so an unchanged color is
        ' reapplied and still triggers a redraw and rebuild.
        Dim evt As New VSColorSplitButtonEventArgs(Me.SelectedColor, False)
        RaiseEvent CustomColorClick(Me, evt)
        If Not evt.Cancel Then
            Me.SelectedColor = CType(evt.Color, System.Drawing.Color)
        End If
    End Sub

#End Region

End Class

''' <summary>
''' Passes a color to event subscribers and lets them cancel or replace it. All three properties are
''' exposed as Object; the setters cast back, so assigning a value that is not a Color to Color
''' throws InvalidCastException.
''' </summary>
Public Class VSColorSplitButtonEventArgs
    Inherits System.EventArgs

    Private _color As Drawing.Color
    Private _isDefault As Boolean
    Private _cancel As Boolean

    Public Sub New(ByVal p_Color As Drawing.Color, ByVal p_isDefault As Boolean)
        _color = p_Color
        _isDefault = p_isDefault
        _cancel = False
    End Sub

    Public Property Color() As Object
        Get
            Return _color
        End Get
        Set(ByVal value As Object)
            _color = CType(value, Drawing.Color)
        End Set
    End Property

    Public ReadOnly Property IsDefault() As Object
        Get
            Return _isDefault
        End Get
    End Property

    Public Property Cancel() As Object
        Get
            Return _cancel
        End Get
        Set(ByVal value As Object)
            ' CType applies Visual Basic conversion rules, so any value convertible to Boolean is
            ' accepted here.
            _cancel = CType(value, Boolean)
        End Set
    End Property

End Class
