''' <summary>
''' Checks on the destination folder of a backup.
''' </summary>
Public Class claTools

    ''' <summary>
    ''' True for a UNC path or a folder on a network drive.
    ''' </summary>
    Public Shared Function EstLecteurReseau(ByVal p_strChemin As String) As Boolean
        If p_strChemin Is Nothing OrElse p_strChemin.Trim.Length = 0 Then Return False
        If p_strChemin.StartsWith("\\") Then Return True
        Try
            Return New IO.DriveInfo(IO.Path.GetPathRoot(IO.Path.GetFullPath(p_strChemin))).DriveType = IO.DriveType.Network
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The UNC form of a path on a mapped network drive (\\server\share\...), as the SQL Server
    ''' machine sees it. A path that has no UNC form is returned as it is.
    ''' </summary>
    Public Shared Function GetUNCPath(ByVal p_strChemin As String) As String
        If p_strChemin.StartsWith("\\") OrElse p_strChemin.Length < 2 OrElse p_strChemin(1) <> ":"c Then Return p_strChemin
        Dim strCle As String = "Network\" & p_strChemin.Substring(0, 1)
        Try
            Using oCle As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strCle)
                If oCle IsNot Nothing Then Return CStr(oCle.GetValue("RemotePath")) & p_strChemin.Substring(2)
            End Using
        Catch ex As Exception
        End Try
        Return p_strChemin
    End Function

End Class
