' STAND-IN for SQL Server, which these machines lack. A small server on loopback that answers, over
' TDS, what MelsaRio sends through System.Data.SqlClient (PRELOGIN without encryption, LOGIN7 with
' the program's logins, SQL batches and sp_executesql calls), and the SQL Browser request on UDP
' 1434. Its databases are the files NAME.mdf of its data folder (their content), with the recovery
' model in NAME.recovery (SIMPLE when absent). BACKUP writes a backup set holding the database's
' content into the file named by @Disk, appended with NOINIT. With --host NAME it also listens on
' the addresses NAME resolves to: Mono resolves this machine's own name to its interface addresses,
' not to loopback, so `--host $(hostname)` lets the program reach it under the machine's name.
'   mono SqlServerStandIn.exe --data DIR [--port 1433] [--browser-port 1434] [--host NAME]
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

Public Module Program

    Private Const VERSION As String = "15.0.2000"
    ' The program's files send two placeholders for the same secret of some logins: each is taken.
    Private ReadOnly Logins As New Dictionary(Of String, String()) From {
        {"PROSPER", {"<PROSPER_PASSWORD>"}}, {"reflexclient", {"<REFLEXCLIENT_PASSWORD>"}},
        {"user_reflexclient", {"<USER_REFLEXCLIENT_PASSWORD>", "<REFLEXCLIENT26_PASSWORD>"}},
        {"user_directplanning", {"<USER_DIRECTPLANNING_PASSWORD>", "<DIRECTPLANNING_PASSWORD>"}},
        {"tfs", {"<TFS_PASSWORD>"}}}
    Private _Data As String
    Private _Port As Integer = 1433

    Public Function Main(ByVal args() As String) As Integer
        Dim intBrowser As Integer = 1434
        Dim lstAdresses As New List(Of IPAddress) From {IPAddress.Loopback}
        For i As Integer = 0 To args.Length - 2
            Select Case args(i)
                Case "--data" : _Data = Path.GetFullPath(args(i + 1))
                Case "--port" : _Port = CInt(args(i + 1))
                Case "--browser-port" : intBrowser = CInt(args(i + 1))
                Case "--host" : lstAdresses.AddRange(Dns.GetHostAddresses(args(i + 1)).Where(Function(a) a.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(a)))
            End Select
        Next
        If _Data Is Nothing Then
            Console.Error.WriteLine("usage: SqlServerStandIn.exe --data DIR [--port 1433] [--browser-port 1434] [--host NAME]")
            Return 1
        End If
        Directory.CreateDirectory(_Data)
        For Each oAdresse As IPAddress In lstAdresses
            Dim oBrowser As New Thread(Sub() Browser(oAdresse, intBrowser)) With {.IsBackground = True}
            oBrowser.Start()
            Dim oEcoute As New TcpListener(oAdresse, _Port)
            oEcoute.Start()
            Dim oAccepte As New Thread(Sub() Accepte(oEcoute)) With {.IsBackground = True}
            oAccepte.Start()
            Console.WriteLine("SQL Server stand-in on " & oAdresse.ToString & ":" & _Port & ", data in " & _Data)
        Next
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    Private Sub Accepte(ByVal oEcoute As TcpListener)
        Do
            Dim oClient As TcpClient = oEcoute.AcceptTcpClient()
            Dim t As New Thread(Sub() Session(oClient)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ''' <summary>
    ''' SQL Browser: any CLNT_ (U)CAST request gets this machine's one instance.
    ''' </summary>
    Private Sub Browser(ByVal p_Adresse As IPAddress, ByVal p_Port As Integer)
        Try
            Using u As New UdpClient(New IPEndPoint(p_Adresse, p_Port))
                Do
                    Dim oDistant As New IPEndPoint(IPAddress.Any, 0)
                    Dim tab As Byte() = u.Receive(oDistant)
                    ' A CLNT_UCAST_INST request gets this answer whatever instance it names,
                    ' whereas SQL Server Browser replies only for an instance it knows.
                    If tab.Length = 0 OrElse tab(0) > 4 Then Continue Do
                    Dim b As Byte() = Encoding.ASCII.GetBytes("ServerName;" & Environment.MachineName & ";InstanceName;MSSQLSERVER;IsClustered;No;Version;" & VERSION & ";tcp;" & _Port & ";;")
                    Dim r As New List(Of Byte) From {5, CByte(b.Length And 255), CByte(b.Length >> 8)}
                    r.AddRange(b)
                    u.Send(r.ToArray(), r.Count, oDistant)
                Loop
            End Using
        Catch ex As SocketException
            Console.Error.WriteLine("SQL Browser not started: " & ex.Message)
        End Try
    End Sub

#Region "TDS"
    Private Function LirePaquet(ByVal s As Stream, ByRef p_Type As Byte) As Byte()
        Dim oMessage As New MemoryStream
        Do
            Dim h(7) As Byte
            If Not LireTout(s, h) Then Return Nothing
            p_Type = h(0)
            Dim data((h(2) * 256 + h(3)) - 9) As Byte
            If Not LireTout(s, data) Then Return Nothing
            oMessage.Write(data, 0, data.Length)
            If (h(1) And 1) = 1 Then Return oMessage.ToArray()
        Loop
    End Function

    Private Function LireTout(ByVal s As Stream, ByVal tab As Byte()) As Boolean
        Dim n As Integer = 0
        While n < tab.Length
            Dim lu As Integer = s.Read(tab, n, tab.Length - n)
            If lu <= 0 Then Return False
            n += lu
        End While
        Return True
    End Function

    Private Sub Envoyer(ByVal s As Stream, ByVal p_Type As Byte, ByVal data As Byte())
        Dim pos As Integer = 0
        Dim id As Byte = 1
        Do
            Dim n As Integer = Math.Min(4088, data.Length - pos)
            Dim fin As Boolean = pos + n >= data.Length
            Dim h As Byte() = {p_Type, CByte(If(fin, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, id, 0}
            s.Write(h, 0, 8)
            s.Write(data, pos, n)
            pos += n
            id = CByte((id + 1) Mod 256)
            If fin Then Exit Do
        Loop
        s.Flush()
    End Sub

    ''' <summary>
    ''' Builds the tokens of one answer.
    ''' </summary>
    Private Class Reponse
        Public ReadOnly B As New List(Of Byte)
        Public Sub US(ByVal v As Integer)
            B.Add(CByte(v And 255)) : B.Add(CByte((v >> 8) And 255))
        End Sub
        Public Sub L(ByVal v As Integer)
            B.AddRange(BitConverter.GetBytes(v))
        End Sub
        Public Sub BVarchar(ByVal t As String)
            B.Add(CByte(t.Length)) : B.AddRange(Encoding.Unicode.GetBytes(t))
        End Sub
        Public Sub UsVarchar(ByVal t As String)
            US(t.Length) : B.AddRange(Encoding.Unicode.GetBytes(t))
        End Sub
        Public Sub Done(ByVal p_Statut As Integer, ByVal p_Lignes As Long)
            B.Add(&HFD) : US(p_Statut) : US(0) : B.AddRange(BitConverter.GetBytes(p_Lignes))
        End Sub
        Public Sub Erreur(ByVal p_Numero As Integer, ByVal p_Classe As Byte, ByVal p_Texte As String)
            Dim t As New Reponse
            t.L(p_Numero) : t.B.Add(1) : t.B.Add(p_Classe) : t.UsVarchar(p_Texte) : t.BVarchar(Environment.MachineName) : t.BVarchar("") : t.L(1)
            B.Add(&HAA) : US(t.B.Count) : B.AddRange(t.B)
        End Sub
        Public Sub EnvChange(ByVal p_Type As Byte, ByVal p_Nouveau As Byte(), ByVal p_Ancien As Byte())
            B.Add(&HE3) : US(1 + 2 + p_Nouveau.Length + p_Ancien.Length) : B.Add(p_Type)
            B.Add(CByte(p_Nouveau.Length \ If(p_Type = 7, 1, 2))) : B.AddRange(p_Nouveau)
            B.Add(CByte(p_Ancien.Length \ If(p_Type = 7, 1, 2))) : B.AddRange(p_Ancien)
        End Sub
    End Class

    Private Sub Session(ByVal oClient As TcpClient)
        Try
            Using oClient
                Dim s As NetworkStream = oClient.GetStream()
                Do
                    Dim t As Byte
                    Dim data As Byte() = LirePaquet(s, t)
                    If data Is Nothing Then Exit Do
                    Select Case t
                        Case &H12 : Envoyer(s, 4, PreLogin())
                        Case &H10
                            Dim r As Reponse = Login(data)
                            Envoyer(s, 4, r.B.ToArray())
                        Case 1 : Envoyer(s, 4, Executer(Encoding.Unicode.GetString(data, SauterEntetes(data), data.Length - SauterEntetes(data)), New Dictionary(Of String, Object)).B.ToArray())
                        Case 3 : Envoyer(s, 4, Rpc(data).B.ToArray())
                        Case 6 : Dim r As New Reponse : r.Done(&H20, 0) : Envoyer(s, 4, r.B.ToArray())
                    End Select
                Loop
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException
        End Try
    End Sub

    Private Function PreLogin() As Byte()
        ' VERSION, ENCRYPTION = not supported, INSTOPT, THREADID, MARS, then the option data.
        Dim r As New List(Of Byte)
        ' Encryption is answered as not supported, so logins travel unencrypted; SQL Server itself
        ' offers at least login encryption.
        Dim opts As Byte()() = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim pos As Integer = opts.Length * 5 + 1
        For i As Integer = 0 To opts.Length - 1
            r.AddRange({CByte(i), CByte(pos >> 8), CByte(pos And 255), 0, CByte(opts(i).Length)})
            pos += opts(i).Length
        Next
        r.Add(&HFF)
        For Each o As Byte() In opts
            r.AddRange(o)
        Next
        Return r.ToArray()
    End Function

    Private Function Chaine(ByVal d As Byte(), ByVal p_Position As Integer) As String
        Dim ib As Integer = BitConverter.ToUInt16(d, p_Position)
        Dim cch As Integer = BitConverter.ToUInt16(d, p_Position + 2)
        Return Encoding.Unicode.GetString(d, ib, cch * 2)
    End Function

    Private Function Login(ByVal d As Byte()) As Reponse
        Dim r As New Reponse
        ' The user name and password are the only LOGIN7 fields read; the requested database,
        ' packet size and language are ignored. Every session therefore starts in master with
        ' 4096-byte packets, where SQL Server would switch to the requested database. A login
        ' without a listed user name fails.
        Dim strUser As String = Chaine(d, 40)
        Dim ib As Integer = BitConverter.ToUInt16(d, 44)
        Dim cch As Integer = BitConverter.ToUInt16(d, 46)
        Dim pwd(cch * 2 - 1) As Byte
        For i As Integer = 0 To pwd.Length - 1
            Dim b As Integer = d(ib + i) Xor &HA5
            pwd(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim tabMotsPasse As String() = Nothing
        ' Only the user names and secrets in Logins are accepted. User names compare
        ' case-sensitively here, while SQL Server normally compares login names
        ' case-insensitively.
        If Not Logins.TryGetValue(strUser, tabMotsPasse) OrElse Not tabMotsPasse.Contains(Encoding.Unicode.GetString(pwd)) Then
            r.Erreur(18456, 14, "Login failed for user '" & strUser & "'.")
            r.Done(2, 0)
            Return r
        End If
        r.EnvChange(1, Encoding.Unicode.GetBytes("master"), Encoding.Unicode.GetBytes("master"))
        r.EnvChange(7, New Byte() {9, 4, &HD0, 0, &H34}, New Byte() {})
        r.EnvChange(4, Encoding.Unicode.GetBytes("4096"), Encoding.Unicode.GetBytes("4096"))
        Dim a As New Reponse
        a.B.Add(1) : a.B.AddRange({&H74, 0, 0, 4}) : a.BVarchar("Microsoft SQL Server") : a.B.AddRange({15, 0, 7, 208})
        r.B.Add(&HAD) : r.US(a.B.Count) : r.B.AddRange(a.B)
        r.Done(0, 0)
        Return r
    End Function

    ''' <summary>
    ''' Offset past ALL_HEADERS at the start of a batch or RPC.
    ''' </summary>
    Private Function SauterEntetes(ByVal d As Byte()) As Integer
        If d.Length >= 4 Then
            Dim n As Integer = BitConverter.ToInt32(d, 0)
            If n >= 4 AndAlso n <= d.Length Then Return n
        End If
        Return 0
    End Function

    ''' <summary>
    ''' sp_executesql: the statement, the declarations, then the named values (NVARCHAR, int).
    ''' </summary>
    Private Function Rpc(ByVal d As Byte()) As Reponse
        Dim p As Integer = SauterEntetes(d)
        Dim nl As Integer = BitConverter.ToUInt16(d, p) : p += 2
        ' Any RPC is read as sp_executesql: the procedure name or id is skipped without being
        ' checked, whereas SQL Server would run the named procedure.
        If nl = &HFFFF Then p += 2 Else p += nl * 2
        p += 2
        Dim lstValeurs As New List(Of KeyValuePair(Of String, Object))
        While p < d.Length
            Dim strNom As String = Encoding.Unicode.GetString(d, p + 1, d(p) * 2) : p += 1 + d(p) * 2
            p += 1
            Dim typ As Byte = d(p) : p += 1
            Dim v As Object = Nothing
            Select Case typ
                Case &HE7, &HEF, &HA7, &HAF
                    Dim max As Integer = BitConverter.ToUInt16(d, p) : p += 2 + 5
                    Dim enc As Encoding = If(typ = &HE7 OrElse typ = &HEF, Encoding.Unicode, Encoding.Default)
                    If max = &HFFFF Then
                        Dim total As Long = BitConverter.ToInt64(d, p) : p += 8
                        If total <> -1 Then
                            Dim ms As New MemoryStream
                            Do
                                Dim c As Integer = BitConverter.ToInt32(d, p) : p += 4
                                If c = 0 Then Exit Do
                                ms.Write(d, p, c) : p += c
                            Loop
                            v = enc.GetString(ms.ToArray())
                        End If
                    Else
                        Dim n As Integer = BitConverter.ToUInt16(d, p) : p += 2
                        If n <> &HFFFF Then v = enc.GetString(d, p, n) : p += n
                    End If
                Case &H26
                    p += 1
                    Dim n As Integer = d(p) : p += 1
                    If n = 1 Then v = CInt(d(p)) Else If n = 2 Then v = CInt(BitConverter.ToInt16(d, p)) Else If n = 4 Then v = BitConverter.ToInt32(d, p) Else If n = 8 Then v = BitConverter.ToInt64(d, p)
                    p += n
                ' Only Unicode or ANSI string and int parameters are decoded. SQL Server accepts
                ' any parameter type; here any other type fails the whole call with error 8016.
                Case Else
                    Dim r As New Reponse
                    r.Erreur(8016, 16, "Unsupported parameter type " & typ & " for " & strNom & ".")
                    r.Done(2, 0)
                    Return r
            End Select
            lstValeurs.Add(New KeyValuePair(Of String, Object)(strNom, v))
        End While
        Dim dicParametres As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' The first value is the statement and the second holds the declarations, which are not
        ' read, so parameter types come only from the values sent.
        For i As Integer = 2 To lstValeurs.Count - 1
            dicParametres(lstValeurs(i).Key) = lstValeurs(i).Value
        Next
        Return Executer(CStr(lstValeurs(0).Value), dicParametres)
    End Function
#End Region

#Region "SQL"
    Private Function FichierBase(ByVal p_Nom As String) As String
        Return Path.Combine(_Data, p_Nom & ".mdf")
    End Function

    Private Function Existe(ByVal p_Nom As String) As Boolean
        Return p_Nom IsNot Nothing AndAlso File.Exists(FichierBase(p_Nom))
    End Function

    Private Function Recuperation(ByVal p_Nom As String) As String
        Dim f As String = Path.Combine(_Data, p_Nom & ".recovery")
        Return If(File.Exists(f), File.ReadAllText(f).Trim.ToUpperInvariant, "SIMPLE")
    End Function

    Private Function Valeur(ByVal p As Dictionary(Of String, Object), ByVal n As String) As Object
        Dim v As Object = Nothing
        p.TryGetValue(n, v)
        Return v
    End Function

    ''' <summary>
    ''' Runs the statements this program sends; anything else is answered with an empty DONE.
    ''' </summary>
    Private Function Executer(ByVal p_Sql As String, ByVal p As Dictionary(Of String, Object)) As Reponse
        Dim r As New Reponse
        Dim m As Match
        Dim sql As String = p_Sql.Trim
        Dim strCondition As String = Nothing
        m = Regex.Match(sql, "^if\s+exists\s*\(\s*select\s+\*\s+from\s+sysdatabases\s+where\s+name\s*=\s*(@\w+)\s*\)\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then
            strCondition = CStr(Valeur(p, m.Groups(1).Value))
            sql = m.Groups(2).Value.Trim
            If Not Existe(strCondition) Then
                r.Done(0, 0)
                Return r
            End If
        End If

        ' Any statement naming sysdatabases returns a single database_name column listing the .mdf
        ' files, filtered only by @Name, whatever its select list or where clause asks. SQL Server
        ' would return the columns requested.
        If Regex.IsMatch(sql, "sysdatabases", RegexOptions.IgnoreCase) Then
            Dim strFiltre As String = CStr(Valeur(p, "@Name"))
            Dim lst As New List(Of String)
            For Each f As String In Directory.GetFiles(_Data, "*.mdf")
                Dim n As String = Path.GetFileNameWithoutExtension(f)
                If strFiltre Is Nothing OrElse String.Equals(n, strFiltre, StringComparison.OrdinalIgnoreCase) Then lst.Add(n)
            Next
            lst.Sort(StringComparer.OrdinalIgnoreCase)
            r.B.Add(&H81) : r.US(1) : r.L(0) : r.US(1) : r.B.Add(&HE7) : r.US(256) : r.B.AddRange({9, 4, &HD0, 0, &H34}) : r.BVarchar("database_name")
            For Each n As String In lst
                r.B.Add(&HD1) : r.US(n.Length * 2) : r.B.AddRange(Encoding.Unicode.GetBytes(n))
            Next
            r.Done(&H10, lst.Count)
            Return r
        End If

        m = Regex.Match(sql, "^ALTER\s+DATABASE\s+\[((?:[^\]]|\]\])+)\]\s+SET\s+RECOVERY\s+(FULL|SIMPLE|BULK_LOGGED)\s*;?$", RegexOptions.IgnoreCase)
        If m.Success Then
            Dim n As String = m.Groups(1).Value.Replace("]]", "]")
            If Not Existe(n) Then Return ErreurBase(r, n)
            File.WriteAllText(Path.Combine(_Data, n & ".recovery"), m.Groups(2).Value.ToUpperInvariant)
            r.Done(0, 0)
            Return r
        End If

        m = Regex.Match(sql, "^BACKUP\s+(DATABASE|LOG)\s+\[((?:[^\]]|\]\])+)\]\s+TO\s+DISK\s*=\s*(@\w+)\s+WITH\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then
            Dim strType As String = m.Groups(1).Value.ToUpperInvariant
            Dim n As String = m.Groups(2).Value.Replace("]]", "]")
            Dim strOptions As String = m.Groups(4).Value
            If Not Existe(n) Then Return ErreurBase(r, n)
            If strType = "LOG" AndAlso Recuperation(n) = "SIMPLE" Then
                r.Erreur(4208, 16, "The statement BACKUP LOG is not allowed while the recovery model is SIMPLE. Use BACKUP DATABASE or change the recovery model using ALTER DATABASE.")
                r.Erreur(3013, 16, "BACKUP LOG is terminating abnormally.")
                r.Done(2, 0)
                Return r
            End If
            Dim strDisque As String = CStr(Valeur(p, m.Groups(3).Value)).Replace("\"c, "/"c)
            Dim nm As Match = Regex.Match(strOptions, "NAME\s*=\s*(@\w+)", RegexOptions.IgnoreCase)
            Dim strNom As String = If(nm.Success, CStr(Valeur(p, nm.Groups(1).Value)), "")
            Try
                ' Only INIT as a whole word truncates the file; NOINIT or no option appends. The
                ' set holds a text header, the raw .mdf bytes for DATABASE (nothing for LOG) and
                ' an end marker, not the tape format SQL Server writes, so SQL Server cannot
                ' restore it.
                Using f As New FileStream(strDisque, If(Regex.IsMatch(strOptions, "\bINIT\b", RegexOptions.IgnoreCase), FileMode.Create, FileMode.Append))
                    Dim h As Byte() = Encoding.UTF8.GetBytes("BACKUP SET " & strType & " [" & n & "] NAME=" & strNom & " DATE=" & DateTime.Now.ToString("s") & vbLf)
                    f.Write(h, 0, h.Length)
                    Dim c As Byte() = If(strType = "DATABASE", File.ReadAllBytes(FichierBase(n)), New Byte() {})
                    f.Write(c, 0, c.Length)
                    Dim e As Byte() = Encoding.UTF8.GetBytes(vbLf & "END OF BACKUP SET" & vbLf)
                    f.Write(e, 0, e.Length)
                End Using
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                r.Erreur(3201, 16, "Cannot open backup device '" & strDisque & "'. Operating system error: " & ex.Message)
                r.Erreur(3013, 16, "BACKUP " & strType & " is terminating abnormally.")
                r.Done(2, 0)
                Return r
            End Try
            ' No progress or completion messages are sent before this DONE, unlike SQL Server,
            ' which reports the pages a backup processed.
            r.Done(0, 0)
            Return r
        End If

        r.Done(0, 0)
        Return r
    End Function

    Private Function ErreurBase(ByVal r As Reponse, ByVal n As String) As Reponse
        r.Erreur(911, 16, "Database '" & n & "' does not exist. Make sure that the name is entered correctly.")
        r.Done(2, 0)
        Return r
    End Function
#End Region

End Module
