' Extends the RichTextBox with text and file drops, link opening for web and mail addresses, a
' context menu whose labels can be set for every instance, and page-by-page printing. Print is
' called once per PrintPage event and keeps the next character to print in _charPrint.
' f_Print_Page passes one page to the control through EM_FORMATRANGE and returns where the
' following page starts. The context menu is rebuilt on each opening from the shared Msg_ strings,
' and falls back to French labels when they are empty. InsertText and AppendText leave the caret
' after the new text, scroll it into view and give the control focus.
Imports System.ComponentModel

Public Class VSRichTextBox
  Inherits System.Windows.Forms.RichTextBox

#Region "Menu Contextuel"

  ''' <summary>
  ''' ANSI import of SendMessage, used here only for EM_FORMATRANGE, with wp as the render flag and
  ''' lp as a pointer to a FORMATRANGE.
  ''' </summary>
  Private Declare Ansi Function SendMessage Lib "USER32" Alias "SendMessageA" (ByVal hWnd As IntPtr, _
  ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
  ''' <summary>
  ''' Field order and types follow the Win32 layout, because StructureToPtr copies the fields in
  ''' declaration order; the values are in twips.
  ''' </summary>
  Private Structure RECT
    Dim Left As Integer
    Dim Top As Integer
    Dim Right As Integer
    Dim Bottom As Integer
  End Structure
  Private Structure CHARRANGE
    Dim cpMin As Integer
    Dim cpMax As Integer
  End Structure
  ''' <summary>
  ''' Holds both device contexts, the margin and page rectangles, and the character range, all sent
  ''' to the control as one unmanaged block.
  ''' </summary>
  Private Structure FORMATRANGE
    Dim hdc As IntPtr
    Dim hdcTarget As IntPtr
    Dim rc As RECT
    Dim rcPage As RECT
    Dim chrg As CHARRANGE
  End Structure
  ''' <summary>
  ''' Converts hundredths of an inch, the unit of the print bounds, to twips at 1440 per inch: 100
  ''' times 14.4 gives 1440.
  ''' </summary>
  Private Const AnInch As Double = 14.4
  Private Const WM_USER As Integer = &H400
  Private Const EM_FORMATRANGE As Integer = (WM_USER + 57)

  ''' <summary>
  ''' Index of the first character not yet printed, kept between PrintPage calls; it is reset to 0
  ''' once the last page is done.
  ''' </summary>
  Private _charPrint As Integer = 0
  ''' <summary>
  ''' Return the RTF content of the RichTextBox.
  ''' A value that is not in RTF format is set as plain Text
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overloads Property Rtf() As String
    Get
      Return MyBase.Rtf
    End Get
    Set(ByVal value As String)
      ' Nothing or an empty string clears the control by setting Text to empty.
      If Not value Is Nothing AndAlso Not IsDBNull(value) AndAlso Not String.IsNullOrEmpty(value) Then
        ' Only a value starting with "{\rtf" goes to the RTF parser; for example "Hello" is stored
        ' as plain text.
        If value.StartsWith("{\rtf") Then
          MyBase.Rtf = value
        Else
          MyBase.Text = value
        End If
      Else
        MyBase.Text = String.Empty
      End If

    End Set
  End Property

#Region "Multilangue"
  ''' <summary>
  ''' Shared by every instance; an empty label makes the menu use its built-in French text.
  ''' </summary>
  Private Shared _Msg_Cut As String = ""
  Private Shared _Msg_Copy As String = ""
  Private Shared _Msg_Paste As String = ""
  Private Shared _Msg_Delete As String = ""
  Private Shared _Msg_SelectAll As String = ""

  ''' <summary>
  ''' Intitule du menu "Couper"
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Browsable(False)> _
 <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Shared Property Msg_Cut() As String
    Get
      Return _Msg_Cut
    End Get
    Set(ByVal value As String)
      _Msg_Cut = value
    End Set
  End Property

  ''' <summary>
  ''' Intitule du menu "Copier"
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Browsable(False)> _
 <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Shared Property Msg_Copy() As String
    Get
      Return _Msg_Copy
    End Get
    Set(ByVal value As String)
      _Msg_Copy = value
    End Set
  End Property

  ''' <summary>
  ''' Intitule du menu "Coller"
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
    <Browsable(False)> _
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Shared Property Msg_Paste() As String
    Get
      Return _Msg_Paste
    End Get
    Set(ByVal value As String)
      _Msg_Paste = value
    End Set
  End Property

  ''' <summary>
  ''' Intitule du menu "Supprimer"
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
    <Browsable(False)> _
 <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Shared Property Msg_Delete() As String
    Get
      Return _Msg_Delete
    End Get
    Set(ByVal value As String)
      _Msg_Delete = value
    End Set
  End Property

  ''' <summary>
  ''' Intitule du menu "Tout selectionner"
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Browsable(False)> _
 <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Shared Property Msg_SelectAll() As String
    Get
      Return _Msg_SelectAll
    End Get
    Set(ByVal value As String)
      _Msg_SelectAll = value
    End Set
  End Property

#End Region

  Public Sub New()
    ' Cet appel est nécessaire pour le concepteur.
    InitializeComponent()

    ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

  End Sub

  Public Sub InsertText(ByVal p_Texte As String)
    ' This substring's length equals SelectionStart, so it records the caret position before the
    ' insertion.
    Dim l_Start As String = Me.Rtf.Substring(0, Me.SelectionStart)
    Dim l_Texte As String
    ' Text that ends with a line break is inserted unchanged; other text gets a trailing space to
    ' separate it from what follows.
    If p_Texte.EndsWith(vbCrLf) Then
      l_Texte = p_Texte
    Else
      l_Texte = p_Texte & " "
    End If

    ' Collapsing the selection makes the insert go at the caret instead of replacing the selected
    ' text.
    Me.SelectionLength = 0
    Dim l_Longueur As Integer = Me.TextLength
    Me.SelectedText = l_Texte
    ' The control may keep a line break as one character, so the caret moves by what the text grew.
    Me.SelectionStart = l_Start.Length + Me.TextLength - l_Longueur

    Me.SelectionLength = 0
    Me.ScrollToCaret()
    Me.Focus()
  End Sub
  ''' <summary>
  ''' With p_NewLine set, the text goes on a new line unless the box is empty, so no blank first
  ''' line is created.
  ''' </summary>
  Public Overloads Sub AppendText(ByVal p_Texte As String, ByVal p_NewLine As Boolean)
    Dim l_Texte As String
    If Not p_NewLine OrElse Me.Text.Length = 0 Then
      l_Texte = p_Texte
    Else
      l_Texte = vbCrLf & p_Texte
    End If

    MyBase.AppendText(l_Texte)
    ' The RTF length is never less than the text length, so this places the caret at the end of
    ' the text.
    Me.SelectionStart = Me.Rtf.Length
    Me.SelectionLength = 0
    Me.ScrollToCaret()
    Me.Focus()

  End Sub
  Private Sub VSRichTextBox_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
    ' Text and file lists are accepted as a copy; any other data shows the no-drop cursor.
    If e.Data.GetDataPresent(DataFormats.Text) OrElse e.Data.GetDataPresent(DataFormats.FileDrop) Then
      e.Effect = DragDropEffects.Copy
    Else
      e.Effect = DragDropEffects.None
    End If
  End Sub

  Private Sub VSRichTextBox_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
    ' Text takes precedence when both formats are present; each dropped path is inserted on its
    ' own line, with no trailing space because it ends with a line break.
    If e.Data.GetDataPresent(DataFormats.Text) Then
      InsertText(CStr(e.Data.GetData(DataFormats.Text)))
    ElseIf e.Data.GetDataPresent(DataFormats.FileDrop) Then
      Dim l_Files() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
      For Each l_File As String In l_Files
        InsertText(l_File & vbCrLf)
      Next
    End If
    e.Effect = DragDropEffects.None
  End Sub

  Private Sub Link_Clicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles Me.LinkClicked
    Try
      Dim l_Uri As Uri = Nothing
      ' Only absolute URIs with an http, https, ftp or mailto scheme are launched; other links are
      ' ignored, and any failure to start the process is swallowed.
      If Uri.TryCreate(e.LinkText, UriKind.Absolute, l_Uri) AndAlso IsWebOrMailScheme(l_Uri) Then
        Process.Start(l_Uri.AbsoluteUri)
      End If
    Catch
    End Try
  End Sub

  Private Shared Function IsWebOrMailScheme(ByVal p_Uri As Uri) As Boolean
    Return p_Uri.Scheme = Uri.UriSchemeHttp OrElse p_Uri.Scheme = Uri.UriSchemeHttps _
      OrElse p_Uri.Scheme = Uri.UriSchemeFtp OrElse p_Uri.Scheme = Uri.UriSchemeMailto
  End Function
#Region "Print"
  ''' <summary>
  ''' Print Contebt of Rich Text Box
  ''' </summary>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Public Sub Print(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    ' A charTo of -1 means print to the end of the text.
    _charPrint = f_Print_Page(_charPrint, -1, e)

    ' The result is the first character that did not fit: for a 3000-character text where 1200 fit
    ' on the page, 1200 is returned, another page is requested, and the next call starts there.
    If (_charPrint < Me.TextLength) Then
      e.HasMorePages = True
    Else
      _charPrint = 0
      ' After the last page, the control releases the printer information it cached.
      SendMessage(Me.Handle, EM_FORMATRANGE, IntPtr.Zero, IntPtr.Zero)
    End If
  End Sub

  ''' <summary>
  ''' Print part Of Contebt of Rich Text Box
  ''' </summary>
  ''' <param name="charFrom">First character to print</param>
  ''' <param name="charTo">Last Character to print</param>
  ''' <param name="e">PrintPageEventArgs</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function f_Print_Page(ByVal charFrom As Integer, ByVal charTo As Integer, _
    ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Integer

    ' An empty control prints nothing and returns 0, so Print ends the job.
    If Me.TextLength = 0 Then
      Return 0
    End If

    ' Only a real upper bound is clamped; if the start is past it, no page is formatted and charTo
    ' is returned.
    If charTo > -1 Then
      If charTo > Me.TextLength Then
        charTo = Me.TextLength
      End If
      If charFrom > charTo Then
        Return charTo
      End If
    End If

    Dim cr As CHARRANGE
    cr.cpMin = charFrom
    cr.cpMax = charTo

    Dim fr As FORMATRANGE
    fr.chrg = cr

    Dim hdc As IntPtr
    Dim hdcTarget As IntPtr
    Dim marginArea As RECT
    Dim pageArea As RECT

    ' For example, a 100 left margin, in hundredths of an inch, becomes 1440 twips.
    marginArea.Top = CInt(e.MarginBounds.Top * AnInch)
    marginArea.Bottom = CInt(e.MarginBounds.Bottom * AnInch)
    marginArea.Left = CInt(e.MarginBounds.Left * AnInch)
    marginArea.Right = CInt(e.MarginBounds.Right * AnInch)

    pageArea.Top = CInt(e.PageBounds.Top * AnInch)
    pageArea.Bottom = CInt(e.PageBounds.Bottom * AnInch)
    pageArea.Left = CInt(e.PageBounds.Left * AnInch)
    pageArea.Right = CInt(e.PageBounds.Right * AnInch)

    ' The same printer DC is used both to render and to measure the layout; it must be released
    ' before the Graphics is used again.
    hdc = e.Graphics.GetHdc()
    hdcTarget = hdc

    fr.hdc = hdc
    fr.hdcTarget = hdcTarget
    fr.rc = marginArea
    fr.rcPage = pageArea

    Dim res As IntPtr = IntPtr.Zero
    Dim flag As IntPtr = IntPtr.Zero
    Dim lParam As IntPtr = IntPtr.Zero
    ' A wParam of 1 makes the control draw the page instead of only measuring it.
    flag = New IntPtr(1)
    lParam = Nothing
    ' SendMessage is synchronous, so the unmanaged copy of the structure can be freed as soon as
    ' it returns.
    lParam = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(System.Runtime.InteropServices.Marshal.SizeOf(fr))
    System.Runtime.InteropServices.Marshal.StructureToPtr(fr, lParam, False)

    res = SendMessage(Me.Handle, EM_FORMATRANGE, flag, lParam)
    System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lParam)

    e.Graphics.ReleaseHdc(hdc)

    Return res.ToInt32()
  End Function
#End Region

  ''' <summary>
  ''' Items are rebuilt on each opening so their labels and enabled states match the current
  ''' ReadOnly flag, selection and text.
  ''' </summary>
  Private Sub crms_Cube_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cms_Edit.Opening
    Dim l_ContextMenu As System.Windows.Forms.ContextMenuStrip = Me.cms_Edit
    Dim l_ContextMenuItems As System.Windows.Forms.ToolStripItemCollection = l_ContextMenu.Items()
    Dim l_Menu As ToolStripItem
    l_ContextMenuItems.Clear()

    ' A read-only control shows only Copy and Select All; Cut, Paste and Delete appear only when
    ' editing is allowed.
    If Not Me.ReadOnly Then
      l_Menu = l_ContextMenuItems.Add(CStr(IIf(_Msg_Cut.Length > 0, _Msg_Cut, "Couper")), Nothing, AddressOf cms_Cut)
      l_Menu.Enabled = SelectedText.Length > 0
    End If
    l_Menu = l_ContextMenuItems.Add(CStr(IIf(_Msg_Copy.Length > 0, _Msg_Copy, "Copier")), Nothing, AddressOf cms_Copy)
    l_Menu.Enabled = SelectedText.Length > 0

    If Not Me.ReadOnly Then
      ' Paste stays enabled; cms_Paste itself checks that the clipboard holds text.
      l_Menu = l_ContextMenuItems.Add(CStr(IIf(_Msg_Paste.Length > 0, _Msg_Paste, "Coller")), Nothing, AddressOf cms_Paste)

      l_Menu = l_ContextMenuItems.Add(CStr(IIf(_Msg_Delete.Length > 0, _Msg_Delete, "Supprimer")), Nothing, AddressOf cms_Delete)
      l_Menu.Enabled = SelectedText.Length > 0
    End If
    l_ContextMenuItems.Add("-")
    l_Menu = l_ContextMenuItems.Add(CStr(IIf(_Msg_SelectAll.Length > 0, _Msg_SelectAll, "Tout Selectionner")), Nothing, AddressOf cms_SelectAll)
    l_Menu.Enabled = Me.Text.Length > 0
    ' The opening is cancelled when the collection holds no items.
    e.Cancel = cms_Edit.Items.Count = 0
  End Sub

  ''' <summary>
  ''' Applies bold Arial 12 to the selection, and only when the selection is not empty.
  ''' </summary>
  Private Sub cms_Bold()
    Dim l_Font As Font = New Font("Arial", 12, FontStyle.Bold)
    If Me.SelectionLength > 0 Then
      Me.SelectionFont = l_Font
    End If
  End Sub
  ''' <summary>
  ''' Cut is a copy followed by a delete; both do nothing without a selection.
  ''' </summary>
  Private Sub cms_Cut()
    cms_Copy()
    cms_Delete()
  End Sub

  Private Sub cms_Copy()
    If Me.SelectionLength > 0 Then
      ' Only plain text goes to the clipboard, so formatting is not kept.
      Clipboard.SetText(Me.SelectedText)
    End If

  End Sub
  Private Sub cms_Paste()
    Dim l_Dto As IDataObject = Clipboard.GetDataObject()

    ' Paste runs only when the clipboard has text data.
    If l_Dto.GetDataPresent(DataFormats.Text) Then
      Me.Paste()
    End If

  End Sub

  Private Sub cms_Delete()
    If Me.SelectionLength > 0 Then
      Me.SelectedText = ""
    End If

  End Sub

  Private Sub cms_SelectAll()
    Me.SelectAll()
  End Sub

#End Region

End Class
