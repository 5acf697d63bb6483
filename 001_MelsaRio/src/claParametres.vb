Imports CalreVo.Kernel

''' <summary>
''' The user's preferences, kept in Preferences.xml in the product's common data folder.
''' </summary>
Public Class claParametres

    Private Const cst_Fichier As String = "Preferences.xml"

    Public Property Serveur_SMTP As String = ""
    Public Property Port_Serveur_SMTP As Integer = 25
    Public Property Liste_Destinataires As String = ""
    Public Property Envoie_Mail_Sur_Erreur As Boolean = False
    Public Property Envoie_Mail_Actif As Boolean = False
    Public Property Execute_Tache_Si_Loguer As Boolean = False
    Public Property Langue As String = "fr-FR"

    ''' <summary>
    ''' Reads the saved preferences; a missing or unreadable file leaves the defaults.
    ''' </summary>
    Public Sub New()
        Try
            Dim strChemin As String = claXmlIniManager.Get_CommonAppData_Path & "\" & cst_Fichier
            If Not IO.File.Exists(strChemin) Then Exit Sub
            Dim x As XElement = XElement.Load(strChemin)
            Serveur_SMTP = CStr(x.Element("Serveur_SMTP"))
            Port_Serveur_SMTP = CInt(x.Element("Port_Serveur_SMTP"))
            Liste_Destinataires = CStr(x.Element("Liste_Destinataires"))
            Envoie_Mail_Sur_Erreur = CBool(x.Element("Envoie_Mail_Sur_Erreur"))
            Envoie_Mail_Actif = CBool(x.Element("Envoie_Mail_Actif"))
            Execute_Tache_Si_Loguer = CBool(x.Element("Execute_Tache_Si_Loguer"))
            Langue = CStr(x.Element("Langue"))
        Catch ex As Exception
        End Try
    End Sub

    Public Function Sauvegarder() As Boolean
        Try
            Dim x As New XElement("Preferences",
                New XElement("Serveur_SMTP", Serveur_SMTP),
                New XElement("Port_Serveur_SMTP", Port_Serveur_SMTP),
                New XElement("Liste_Destinataires", Liste_Destinataires),
                New XElement("Envoie_Mail_Sur_Erreur", Envoie_Mail_Sur_Erreur),
                New XElement("Envoie_Mail_Actif", Envoie_Mail_Actif),
                New XElement("Execute_Tache_Si_Loguer", Execute_Tache_Si_Loguer),
                New XElement("Langue", Langue))
            x.Save(claXmlIniManager.Get_CommonAppData_Path & "\" & cst_Fichier)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
