Imports System.Drawing.Printing
Imports System.IO
Imports CalreVo.Controls

''' <summary>
''' The e-mail box checks its text as it does when the user leaves it.
''' </summary>
Public Class EmailBoxProbe
    Inherits VSEmailTextBox
    ''' <summary>
    ''' Lets the tests run the box's own validation on any text directly, without moving focus in
    ''' and out of the box.
    ''' </summary>
    Public Function Check(ByVal p_Text As String) As Boolean
        Return f_Valider_Saisie(p_Text)
    End Function
End Class

Public Class ControlsTests

    ''' <summary>
    ''' Paints through p_Draw on a white 400×100 bitmap and counts the pixels whose red channel is
    ''' below 128 inside p_Area. Only red is tested, so black or blue strokes count as ink and pure
    ''' red does not; for example, a black 10×10 square inside the area gives 100.
    ''' </summary>
    Private Shared Function InkCount(ByVal p_Draw As Action(Of Graphics), Optional ByVal p_Area As Rectangle = Nothing) As Integer
        Using l_Bitmap As New Bitmap(400, 100)
            Using g As Graphics = Graphics.FromImage(l_Bitmap)
                g.Clear(Color.White)
                p_Draw(g)
            End Using
            ' An omitted Rectangle argument arrives as Rectangle.Empty, so the whole bitmap is
            ' scanned; any area with zero width or height is widened the same way.
            If p_Area.IsEmpty Then p_Area = New Rectangle(0, 0, 400, 100)
            Dim l_Count As Integer = 0
            ' Right and Bottom lie one past the last pixel, hence the −1 on both loops.
            For x As Integer = p_Area.Left To p_Area.Right - 1
                For y As Integer = p_Area.Top To p_Area.Bottom - 1
                    If l_Bitmap.GetPixel(x, y).R < 128 Then l_Count += 1
                Next
            Next
            Return l_Count
        End Using
    End Function

    <Fact>
    Public Sub EmailBox_KeepsGoodAddress_RefusesBadOne()
        ' With no message box on error, a refused address opens no modal window that would stop
        ' the test.
        Dim l_Box As New EmailBoxProbe With {.ShowMessageBoxOnError = False}
        Assert.True(l_Box.Check("jean.dupont@exemple.fr"))
        Assert.Equal("jean.dupont@exemple.fr", l_Box.BoxText)
        ' A refused address keeps the last accepted text in BoxText and turns the background
        ' LightSalmon; an empty text is accepted and brings back the Window colour.
        Assert.False(l_Box.Check("jean.dupont@exemple"))
        Assert.Equal("jean.dupont@exemple.fr", l_Box.BoxText)
        Assert.Equal(Color.LightSalmon, l_Box.BoxBackColor)
        Assert.True(l_Box.Check(""))
        Assert.Equal(SystemColors.Window, l_Box.BoxBackColor)
    End Sub

    <Fact>
    Public Sub FlagBoxes_SetValue_GetValue_KeepOnlyTheirBits()
        ' The expected 1 Or 2 Or 64 (67) shows that Lundi and Mardi took bits 1 and 2 and that
        ' index 6 gave Dimanche bit 64. Bit 4, set by SetValue, belongs to no box and is dropped
        ' by GetValue.
        Dim l_Flags As New VsFlagsCheckBoxes
        l_Flags.Add("Lundi")
        l_Flags.Add("Mardi")
        l_Flags.Add("Dimanche", 6)
        l_Flags.SetValue(1 Or 2 Or 4 Or 64)
        Assert.Equal(1 Or 2 Or 64, l_Flags.GetValue())
        Dim l_Changes As Integer = 0
        ' ValueChange hands its arguments ByRef, so the handler must declare them that way.
        AddHandler l_Flags.ValueChange, Sub(ByRef s As Object, ByRef e As EventArgs) l_Changes += 1
        ' The second box is Mardi's: unchecking it leaves 65 and must raise ValueChange exactly
        ' once.
        CType(l_Flags.Controls(1), VSCheckBox).Checked = False
        Assert.Equal(1 Or 64, l_Flags.GetValue())
        Assert.Equal(1, l_Changes)
    End Sub

    <Fact>
    Public Sub LanguageBox_SelectsTheGivenLanguage_OrTheNeutralOneFirst()
        Dim l_Box As New VSLanguageBox
        l_Box.Fill("fr-FR")
        Assert.Equal("fr-FR", l_Box.SelectedKey)
        ' Filling again with a language given as de-DE still leaves fr-FR selected.
        l_Box.Fill("de-DE")
        Assert.Equal("fr-FR", l_Box.SelectedKey)
    End Sub

    <Fact>
    Public Sub DateTimeBox_KeepsDatesBetweenItsBounds()
        ' A new box holds no date; a date below MinDate, such as 1800, is stored as MinDate
        ' itself.
        Dim l_Box As New VSDateTimeBox
        Assert.True(l_Box.IsNullDate())
        l_Box.BoxDate = #1/1/1800#
        Assert.Equal(l_Box.MinDate, l_Box.BoxDate)
        ' With the Heure type, BoxTime keeps the time of day it is given (10:30 here).
        l_Box.BoxDataType = eDateTimeBoxDataType.Heure
        l_Box.BoxTime = #1/1/2000 10:30:00 AM#
        Assert.Equal(New TimeSpan(10, 30, 0), l_Box.BoxTime.TimeOfDay)
        l_Box.TimeBtnVisible = False
        ' Setting TimeBtnVisible to False must make the property differ from its default, so the
        ' designer writes it out.
        Assert.True(ComponentModel.TypeDescriptor.GetProperties(l_Box)("TimeBtnVisible").ShouldSerializeValue(l_Box))
    End Sub

    <Fact>
    Public Sub DateTimeBox_TimeList_LeavesOutTheSlotsBeforeItsReference()
        ' The reference box stands at 14:00 on the same day, so the 8:00–10:00 slot ends before it
        ' and is left out, while the 15:00–16:00 slot stays.
        Dim l_Reference As New VSDateTimeBox With {.BoxDataType = eDateTimeBoxDataType.DateTime, .BoxDate = #3/4/2024 2:00:00 PM#}
        Dim l_Box As New VSDateTimeBox With {.BoxDataType = eDateTimeBoxDataType.DateTime, .BoxDate = #3/4/2024#, .Controle_Reference = l_Reference}
        l_Box.AddPlage(New VSTimeSlot With {.FromTime = New TimeSpan(8, 0, 0), .ToTime = New TimeSpan(10, 0, 0)})
        l_Box.AddPlage(New VSTimeSlot With {.FromTime = New TimeSpan(15, 0, 0), .ToTime = New TimeSpan(16, 0, 0)})
        ' The menu and the method that fills it are private, so they are reached by reflection
        ' under these exact names; renaming either breaks this test only when it runs. The
        ' CancelEventArgs plays the menu's opening event.
        Dim l_Menu As ContextMenuStrip = CType(GetType(VSDateTimeBox).GetProperty("cms_Heure", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(l_Box), ContextMenuStrip)
        GetType(VSDateTimeBox).GetMethod("MenuContextuel_Heure_Construire", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Box, {l_Menu, New ComponentModel.CancelEventArgs})
        ' Item 0 must be a menu item, not some other strip item, before its text is checked.
        Assert.IsType(Of ToolStripMenuItem)(l_Menu.Items(0))
        ' The first entry is the 15:00 slot.
        Assert.StartsWith("15:00", l_Menu.Items(0).Text)
    End Sub

    <Fact>
    Public Sub NotePad_AppendsLinesAfterItsText()
        Dim l_Pad As New VSNotePad
        l_Pad.BoxText = "un"
        ' Only the two ends of the text are checked, so whatever AppendText puts between the old
        ' text and the new line is allowed.
        l_Pad.AppendText("deux", True)
        Assert.StartsWith("un", l_Pad.BoxText)
        Assert.EndsWith("deux", l_Pad.BoxText)
    End Sub

    <Fact>
    Public Sub ColorPad_Dispose_ReleasesTheControl()
        Dim l_Pad As New VSColorPad
        Dim l_Disposed As Boolean = False
        ' Dispose must still raise Disposed for this control.
        AddHandler l_Pad.Disposed, Sub() l_Disposed = True
        l_Pad.Dispose()
        Assert.True(l_Disposed)
    End Sub

    <Fact>
    Public Sub ComboBox_RaisesResize()
        Dim l_Box As New VSComboBox
        Dim l_Resized As Boolean = False
        AddHandler l_Box.Resize, Sub() l_Resized = True
        ' Changing Width alone must raise Resize.
        l_Box.Width += 40
        Assert.True(l_Resized)
    End Sub

    <Fact>
    Public Sub SplitButton_OpensItsMenu_FromAClickOnItsPaintedArrow()
        Using l_Form As New Form
            Dim l_Button As New VSColorSplitButton With {.AutoSize = False, .Size = New Size(120, 26)}
            l_Button.AddColor(Color.Red, "Rouge")
            l_Button.BuildDropDownList()
            l_Form.Controls.Add(l_Button)
            ' The form is shown and the button refreshed so that it has a handle and has been
            ' painted at 120×26 before the clicks arrive.
            l_Form.Show()
            l_Button.Refresh()
            ' OnMouseDown is protected on Button; calling it by reflection on the instance still
            ' reaches the split button's override.
            Dim l_MouseDown As Reflection.MethodInfo = GetType(Button).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' x = 10 falls in the body of the 120-pixel button: the menu stays closed. y = 13 is
            ' the middle of the 26-pixel height.
            l_MouseDown.Invoke(l_Button, {New MouseEventArgs(MouseButtons.Left, 1, 10, 13, 0)})
            Assert.False(l_Button.ContextMenuStrip.Visible)
            ' x = 112 falls in the last pixels on the right, where the arrow is painted, and must
            ' open the menu.
            l_MouseDown.Invoke(l_Button, {New MouseEventArgs(MouseButtons.Left, 1, 112, 13, 0)})
            Assert.True(l_Button.ContextMenuStrip.Visible)
            ' The menu is closed so that no open drop-down outlives the test.
            l_Button.ContextMenuStrip.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ColorPicker_RaisesTheClickedSwatchColor()
        Dim l_Button As New VSToolStripColorPickerButton
        l_Button.Colors.AddRange({Color.Red, Color.Blue})
        ' The swatches are built from Colors only when InitializeColorPicker runs, so the colours
        ' are added first.
        l_Button.InitializeColorPicker()
        ' Color.Empty marks that no click was raised; item 1 is the second colour, Blue.
        Dim l_Clicked As Color = Color.Empty
        AddHandler l_Button.ColorClick, Sub(s, c) l_Clicked = c
        l_Button.DropDown.Items(1).PerformClick()
        Assert.Equal(Color.Blue, l_Clicked)
    End Sub

    <Fact>
    Public Sub AreaMenuItem_KeepsItsIndexAtZeroOrOne()
        Dim l_Item As New VSToolStripAreaMenuItem
        ' AreaIndex keeps only 0 or 1, so 5 is stored as 1.
        l_Item.AreaIndex = 5
        Assert.Equal(CByte(1), l_Item.AreaIndex)
        ' Area 0 must leave some ink when drawn at 200×22.
        Assert.True(InkCount(Sub(g) l_Item.Area(0).Draw(g, New Size(200, 22))) > 0)

        ' Text in white on a white box leaves no ink.
        Dim l_Labels As New VS5LabelsBaseBox With {.Rect = New Rectangle(0, 0, 200, 40), .BackColor = Color.White, .BorderColor = Color.White, .ForeColor = Color.White}
        l_Labels(0) = "Texte"
        ' No ink at all means the label box draws its border, background and text only in its own
        ' colours.
        Assert.Equal(0, InkCount(AddressOf l_Labels.Draw))
    End Sub

    <Fact>
    Public Sub GridColumn_HidesZero_AndLetsCellFormatChangeTheText()
        Dim l_Grid As New VSDataGrid
        Dim l_Style As New DataGridTableStyle
        ' The column sits in a table style attached to a grid, so it prints with that grid.
        Dim l_Column As New VSDataGridTextBoxColumn(0) With {.ColumnType = eTextBoxColumnType.Integer}
        l_Style.GridColumnStyles.Add(l_Column)
        l_Grid.TableStyles.Add(l_Style)
        Dim l_Bounds As New Rectangle(0, 0, 100, 20)

        ' An integer cell holding 0 prints nothing, while 5 prints.
        Assert.Equal(0, InkCount(Sub(g) l_Column.PrintCell(g, l_Bounds, 0, 0)))
        Assert.True(InkCount(Sub(g) l_Column.PrintCell(g, l_Bounds, 5, 0)) > 0)
        ' A value past the Int32 range (5 000 000 000) must still print in an Integer column.
        Assert.True(InkCount(Sub(g) l_Column.PrintCell(g, l_Bounds, 5000000000L, 0)) > 0)

        Dim l_Rows As New List(Of Integer)
        ' Once a CellFormat handler is attached, its NewText replaces the text, so even the hidden
        ' 0 now prints.
        AddHandler l_Column.CellFormat, Sub(s, e)
                                            l_Rows.Add(e.Row)
                                            e.NewText = "zéro"
                                        End Sub
        Assert.True(InkCount(Sub(g) l_Column.PrintCell(g, l_Bounds, 0, 3)) > 0)
        ' The handler ran once for this print, and it received the row number passed to PrintCell
        ' (3).
        Assert.Equal({3}, l_Rows)
    End Sub

    <Fact>
    Public Sub CsvWriter_SemicolonGivesCommaDecimals_AndQuotesSeparators()
        Dim l_Path As String = Path.GetTempFileName()
        ' With ";" as separator, the Decimal 10.5 is written as 10,5. The field holding ";" is
        ' quoted, and DBNull gives an empty last field, hence the trailing ";". The date is
        ' written as yyyy-MM-dd HH:mm:ss.
        Dim l_Csv As New VSCtlCSVStreamWriter(l_Path, ";")
        l_Csv.AddValue(CObj(10.5D))
        l_Csv.AddValue(CObj("a;b"))
        l_Csv.AddValue(DBNull.Value)
        l_Csv.NewLine()
        l_Csv.AddValue(CObj(#3/4/2024#))
        l_Csv.Close()
        Assert.Equal({"10,5;""a;b"";", "2024-03-04 00:00:00"}, File.ReadAllLines(l_Path))

        ' A new writer on the same path rewrites the file. With "," the Double 10.5 keeps its dot,
        ' a field holding a CRLF is quoted with the break kept inside, and Close ends the file
        ' with a newline.
        l_Csv = New VSCtlCSVStreamWriter(l_Path, ",")
        l_Csv.AddValue(CObj(10.5))
        l_Csv.AddValue(CObj("ligne" & vbCrLf & "suite"))
        l_Csv.Close()
        Assert.Equal("10.5,""ligne" & vbCrLf & "suite""" & Environment.NewLine, File.ReadAllText(l_Path))
        File.Delete(l_Path)
    End Sub

    <Fact>
    Public Sub CtlManager_PrintsBoxValues_AndChecksEntries()
        Dim l_Panel As New Panel With {.Size = New Size(400, 100)}
        Dim l_Box As New VSTextBox With {.Location = New Point(0, 0), .Size = New Size(300, 20), .BoxWidth = 150, .LabelText = "Nom"}
        l_Panel.Controls.Add(l_Box)
        Dim l_Manager As New VSCtlManager
        ' The box is 300 wide with a BoxWidth of 150 and the label "Nom"; the value is expected to
        ' print from x = 152 to 300.
        Dim l_ValueArea As New Rectangle(152, 0, 148, 20)
        ' Each call prints the panel's controls on the bitmap's Graphics through a
        ' PrintPageEventArgs with empty margins and page bounds.
        Dim l_Print = Sub(g As Graphics) l_Manager.Imprimer_Controles_DataBox(New PrintPageEventArgs(g, Rectangle.Empty, Rectangle.Empty, New PageSettings), l_Panel.Controls, Point.Empty)

        ' An empty box prints nothing in the value area, and a filled one prints its text there.
        Assert.Equal(0, InkCount(l_Print, l_ValueArea))
        l_Box.BoxText = "Dupont"
        Assert.True(InkCount(l_Print, l_ValueArea) > 0)

        Dim l_Email As New EmailBoxProbe With {.ShowMessageBoxOnError = False, .BoxText = "jean@exemple"}
        l_Panel.Controls.Add(New Panel)
        ' The e-mail box sits inside a child panel, so the check below must search nested
        ' containers.
        l_Panel.Controls(1).Controls.Add(l_Email)
        ' The invalid text alone does not fail the check: the manager goes by what the box's own
        ' validation left behind, and that has not run yet.
        Assert.True(l_Manager.Valider_Saisie_VSTextBox(l_Panel.Controls))
        ' As when the user leaves the box.
        GetType(Control).GetMethod("OnValidating", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Email.Controls.OfType(Of TextBox).Single(), {New ComponentModel.CancelEventArgs})
        ' After validation has run on the inner TextBox, the same check fails.
        Assert.False(l_Manager.Valider_Saisie_VSTextBox(l_Panel.Controls))
    End Sub

End Class
