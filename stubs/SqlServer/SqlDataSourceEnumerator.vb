' STAND-IN for System.Data.Sql.SqlDataSourceEnumerator, whose GetDataSources throws
' NotImplementedException under Mono. Compiled into MelsaRio off Windows only. It asks the SQL
' Browser protocol (UDP 1434, CLNT_UCAST_EX) of the hosts named by the appSetting SqlBrowserHosts
' (separated by ";", default localhost) and lists the instances they answer with.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace Global.System.Data.Sql

    Public NotInheritable Class SqlDataSourceEnumerator

        Public Shared ReadOnly Property Instance As SqlDataSourceEnumerator = New SqlDataSourceEnumerator

        Private Sub New()
        End Sub

        ''' <summary>
        ''' One row per instance: ServerName, InstanceName, IsClustered, Version.
        ''' </summary>
        Public Function GetDataSources() As DataTable
            Dim tbl As New DataTable("SqlDataSources")
            For Each strColonne As String In {"ServerName", "InstanceName", "IsClustered", "Version"}
                tbl.Columns.Add(strColonne, GetType(String))
            Next
            ' The .NET Framework class finds servers by broadcasting on the local network. Here
            ' only the hosts in the SqlBrowserHosts setting (localhost when unset) are asked, each
            ' with a one-second wait, and hosts that fail or do not answer are skipped without
            ' error.
            Dim strHotes As String = Configuration.ConfigurationManager.AppSettings("SqlBrowserHosts")
            If String.IsNullOrEmpty(strHotes) Then strHotes = "localhost"
            For Each strHote As String In strHotes.Split(";"c)
                If strHote.Trim.Length = 0 Then Continue For
                Try
                    Using oClient As New UdpClient()
                        oClient.Client.ReceiveTimeout = 1000
                        oClient.Connect(strHote.Trim, 1434)
                        oClient.Send(New Byte() {3}, 1)
                        Dim oDistant As New IPEndPoint(IPAddress.Any, 0)
                        Dim tabReponse As Byte() = oClient.Receive(oDistant)
                        If tabReponse.Length > 3 AndAlso tabReponse(0) = 5 Then AjouteInstances(tbl, Encoding.ASCII.GetString(tabReponse, 3, tabReponse.Length - 3))
                    End Using
                Catch ex As SocketException
                End Try
            Next
            Return tbl
        End Function

        ''' <summary>
        ''' The answer lists each instance as "key;value;...;;".
        ''' </summary>
        Private Shared Sub AjouteInstances(ByVal tbl As DataTable, ByVal strReponse As String)
            For Each strInstance As String In strReponse.Split(New String() {";;"}, StringSplitOptions.RemoveEmptyEntries)
                Dim tabParties As String() = strInstance.Split(";"c)
                Dim dicValeurs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For i As Integer = 0 To tabParties.Length - 2 Step 2
                    dicValeurs(tabParties(i)) = tabParties(i + 1)
                Next
                If Not dicValeurs.ContainsKey("ServerName") Then Continue For
                Dim oLigne As DataRow = tbl.NewRow()
                oLigne("ServerName") = dicValeurs("ServerName")
                Dim strInst As String = Nothing
                If dicValeurs.TryGetValue("InstanceName", strInst) AndAlso strInst <> "MSSQLSERVER" Then oLigne("InstanceName") = strInst
                oLigne("IsClustered") = If(dicValeurs.ContainsKey("IsClustered"), dicValeurs("IsClustered"), "No")
                oLigne("Version") = If(dicValeurs.ContainsKey("Version"), dicValeurs("Version"), "")
                tbl.Rows.Add(oLigne)
            Next
        End Sub

    End Class

End Namespace
