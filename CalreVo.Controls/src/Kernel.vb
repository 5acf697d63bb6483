Namespace Global.CalreVo.Kernel

    ''' <summary>
    ''' Text helpers shared by the maker's programs.
    ''' </summary>
    Public Class StringTools

        ''' <summary>
        ''' First line of a text. With p_Ellipsis, "..." marks that more lines follow.
        ''' </summary>
        Public Shared Function Get_1stLine(ByVal p_Text As String, Optional ByVal p_Ellipsis As Boolean = False) As String
            If p_Text Is Nothing Then Return ""
            Dim l_End As Integer = p_Text.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf})
            If l_End = -1 Then Return p_Text
            Return p_Text.Substring(0, l_End) & If(p_Ellipsis AndAlso p_Text.Substring(l_End).Trim.Length > 0, "...", "")
        End Function

    End Class

    ''' <summary>
    ''' Values written into filter expressions.
    ''' </summary>
    Public Class SqlTools

        ''' <summary>
        ''' A date literal, #MM/dd/yyyy HH:mm:ss#, as DataTable.Select and DataView filters read it.
        ''' </summary>
        Public Shared Function PrepareDateTime(ByVal p_Date As Date) As String
            Return "#" & p_Date.ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#"
        End Function

    End Class

    ''' <summary>
    ''' Where the program keeps its files.
    ''' </summary>
    Public Class claXmlIniManager

        ''' <summary>
        ''' The product's folder in the common application data, created when missing.
        ''' </summary>
        Public Shared Function Get_CommonAppData_Path() As String
            Dim l_Path As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Example Vendor\" & Application.ProductName
            IO.Directory.CreateDirectory(l_Path)
            Return l_Path
        End Function

    End Class

End Namespace
