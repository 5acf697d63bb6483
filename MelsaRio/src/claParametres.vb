Imports CalreVo.Kernel

''' <summary>
''' The user's preferences, kept in Preferences.xml in the product's common data folder.
''' </summary>
Public Class claParametres

    ''' <summary>
    ''' One file for the whole machine, since it sits in the common application data folder that the
    ''' configurations also use.
    ''' </summary>
    Private Const cst_Fichier As String = "Preferences.xml"

    Private _strServeur_SMTP As String = ""
    ''' <summary>
    ''' These defaults stay in place on a fresh install or when the preferences file cannot be read:
    ''' port 25, no recipients, mail off, and the French language.
    ''' </summary>
    Private _intPort_Serveur_SMTP As Integer = 25
    Private _strListe_Destinataires As String = ""
    Private _blnEnvoie_Mail_Sur_Erreur As Boolean
    Private _blnEnvoie_Mail_Actif As Boolean
    Private _blnExecute_Tache_Si_Loguer As Boolean
    Private _strLangue As String = "fr-FR"

    ''' <summary>
    ''' Reads the saved preferences; a missing or unreadable file leaves the defaults.
    ''' </summary>
    Public Sub New()
        Try
            Dim strChemin As String = claXmlIniManager.Get_CommonAppData_Path & "\" & cst_Fichier
            ' When there is no file yet, the defaults stay and nothing is written until
            ' Sauvegarder is called.
            If Not IO.File.Exists(strChemin) Then Exit Sub
            Dim oXml As XElement = XElement.Load(strChemin)
            ' Values are read in this order, and the catch stops at the first failure. Preferences
            ' read before that point keep the file's values, and those after it keep their
            ' defaults. For example, a missing Port_Serveur_SMTP element makes CInt throw:
            ' Serveur_SMTP is kept, but Liste_Destinataires and Langue stay at their defaults.
            Serveur_SMTP = CStr(oXml.Element("Serveur_SMTP"))
            Port_Serveur_SMTP = CInt(oXml.Element("Port_Serveur_SMTP"))
            Liste_Destinataires = CStr(oXml.Element("Liste_Destinataires"))
            Envoie_Mail_Sur_Erreur = CBool(oXml.Element("Envoie_Mail_Sur_Erreur"))
            Envoie_Mail_Actif = CBool(oXml.Element("Envoie_Mail_Actif"))
            Execute_Tache_Si_Loguer = CBool(oXml.Element("Execute_Tache_Si_Loguer"))
            ' A missing Langue element gives Nothing rather than fr-FR, because CStr on an absent
            ' element returns Nothing without throwing.
            Langue = CStr(oXml.Element("Langue"))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes every preference at once. Any failure, such as a folder that cannot be written to, is
    ''' returned as False instead of raised.
    ''' </summary>
    Public Function Sauvegarder() As Boolean
        Try
            ' The element names must match the ones the constructor looks up; their order does not
            ' matter when reading.
            Dim oXml As New XElement("Preferences",
                New XElement("Serveur_SMTP", Serveur_SMTP),
                New XElement("Port_Serveur_SMTP", Port_Serveur_SMTP),
                New XElement("Liste_Destinataires", Liste_Destinataires),
                New XElement("Envoie_Mail_Sur_Erreur", Envoie_Mail_Sur_Erreur),
                New XElement("Envoie_Mail_Actif", Envoie_Mail_Actif),
                New XElement("Execute_Tache_Si_Loguer", Execute_Tache_Si_Loguer),
                New XElement("Langue", Langue))
            oXml.Save(claXmlIniManager.Get_CommonAppData_Path & "\" & cst_Fichier)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property Serveur_SMTP As String
        Get
            Return _strServeur_SMTP
        End Get
        Set(value As String)
            _strServeur_SMTP = value
        End Set
    End Property

    Public Property Port_Serveur_SMTP As Integer
        Get
            Return _intPort_Serveur_SMTP
        End Get
        Set(value As Integer)
            _intPort_Serveur_SMTP = value
        End Set
    End Property

    Public Property Liste_Destinataires As String
        Get
            Return _strListe_Destinataires
        End Get
        Set(value As String)
            _strListe_Destinataires = value
        End Set
    End Property

    Public Property Envoie_Mail_Sur_Erreur As Boolean
        Get
            Return _blnEnvoie_Mail_Sur_Erreur
        End Get
        Set(value As Boolean)
            _blnEnvoie_Mail_Sur_Erreur = value
        End Set
    End Property

    Public Property Envoie_Mail_Actif As Boolean
        Get
            Return _blnEnvoie_Mail_Actif
        End Get
        Set(value As Boolean)
            _blnEnvoie_Mail_Actif = value
        End Set
    End Property

    Public Property Execute_Tache_Si_Loguer As Boolean
        Get
            Return _blnExecute_Tache_Si_Loguer
        End Get
        Set(value As Boolean)
            _blnExecute_Tache_Si_Loguer = value
        End Set
    End Property

    Public Property Langue As String
        Get
            Return _strLangue
        End Get
        Set(value As String)
            _strLangue = value
        End Set
    End Property

End Class
