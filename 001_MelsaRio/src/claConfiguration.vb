Imports System.ComponentModel
Imports CalreVo.Kernel

''' <summary>
''' One backup configuration, kept in its own file MelsaRio.Config.NN.xml in the product's common
''' data folder. A new configuration has the identifier -1 until it is saved.
''' </summary>
Public Class claConfiguration

    Private Const cst_Prefixe As String = "MelsaRio.Config."

    Public Sub New()
        Identifiant = -1
        Heure_Planification = Today.AddHours(22)
        Jours_Planification = CType(0, Calrevo.PlanificateurTache.Declencheur.Jours)
    End Sub

    ''' <summary>
    ''' Loads the file p_strNomFichier of the data folder. An empty name gives the placeholder
    ''' configuration 0 of an empty collection.
    ''' </summary>
    Public Sub New(ByVal p_strNomFichier As String)
        Me.New()
        If p_strNomFichier.Length = 0 Then
            Identifiant = 0
            Exit Sub
        End If
        Dim x As XElement = XElement.Load(claXmlIniManager.Get_CommonAppData_Path & "\" & p_strNomFichier)
        Identifiant = CInt(x.Element("Identifiant"))
        Description = CStr(x.Element("Description"))
        Logiciel = CType(CInt(x.Element("Logiciel")), e_Logiciels)
        Serveur = CStr(x.Element("Serveur"))
        Base = CStr(x.Element("Base"))
        Repertoire_Destination = CStr(x.Element("Repertoire_Destination"))
        Nombre_Sauvegarde_Concervee = CShort(CInt(x.Element("Nombre_Sauvegarde_Concervee")))
        Planification_Active = CBool(x.Element("Planification_Active"))
        ExecutionSiLoguer = CBool(x.Element("ExecutionSiLoguer"))
        Heure_Planification = Date.Parse(CStr(x.Element("Heure_Planification")), Globalization.CultureInfo.InvariantCulture)
        Jours_Planification = CType(CInt(x.Element("Jours_Planification")), Calrevo.PlanificateurTache.Declencheur.Jours)
        Compte = CStr(x.Element("Compte"))
        MotPasse = CStr(x.Element("MotPasse"))
    End Sub

    ''' <summary>
    ''' A copy to be saved as a new configuration.
    ''' </summary>
    Public Sub New(ByVal p_Source As claConfiguration)
        Me.New()
        Description = p_Source.Description
        Logiciel = p_Source.Logiciel
        Serveur = p_Source.Serveur
        Base = p_Source.Base
        Repertoire_Destination = p_Source.Repertoire_Destination
        Nombre_Sauvegarde_Concervee = p_Source.Nombre_Sauvegarde_Concervee
        Planification_Active = p_Source.Planification_Active
        ExecutionSiLoguer = p_Source.ExecutionSiLoguer
        Heure_Planification = p_Source.Heure_Planification
        Jours_Planification = p_Source.Jours_Planification
        Compte = p_Source.Compte
        MotPasse = p_Source.MotPasse
    End Sub

    Public Property Identifiant As Integer
    Public Property Description As String = ""
    Public Property Logiciel As e_Logiciels = e_Logiciels.Aucun
    Public Property Serveur As String = ""
    Public Property Base As String = ""
    Public Property Repertoire_Destination As String = ""
    Public Property Nombre_Sauvegarde_Concervee As Short = 1
    Public Property Planification_Active As Boolean
    Public Property ExecutionSiLoguer As Boolean
    Public Property Heure_Planification As Date
    <Browsable(False)> Public Property Jours_Planification As Calrevo.PlanificateurTache.Declencheur.Jours
    Public Property Compte As String = ""
    <Browsable(False)> Public Property MotPasse As String = ""

    Private ReadOnly Property Chemin As String
        Get
            Return claXmlIniManager.Get_CommonAppData_Path & "\" & cst_Prefixe & Format(Identifiant, "00") & ".xml"
        End Get
    End Property

    ''' <summary>
    ''' Writes the file. A new configuration first takes the identifier after the highest one
    ''' found in the folder.
    ''' </summary>
    Public Sub Enregistrement()
        If Identifiant = -1 Then
            Identifiant = 1
            For Each strFichier As String In IO.Directory.GetFiles(claXmlIniManager.Get_CommonAppData_Path, cst_Prefixe & "*.xml")
                Dim intId As Integer
                If Integer.TryParse(IO.Path.GetFileNameWithoutExtension(strFichier).Substring(cst_Prefixe.Length), intId) AndAlso intId >= Identifiant Then
                    Identifiant = intId + 1
                End If
            Next
        End If
        Dim x As New XElement("Configuration",
            New XElement("Identifiant", Identifiant),
            New XElement("Description", Description),
            New XElement("Logiciel", CInt(Logiciel)),
            New XElement("Serveur", Serveur),
            New XElement("Base", Base),
            New XElement("Repertoire_Destination", Repertoire_Destination),
            New XElement("Nombre_Sauvegarde_Concervee", Nombre_Sauvegarde_Concervee),
            New XElement("Planification_Active", Planification_Active),
            New XElement("ExecutionSiLoguer", ExecutionSiLoguer),
            New XElement("Heure_Planification", Heure_Planification.ToString("s", Globalization.CultureInfo.InvariantCulture)),
            New XElement("Jours_Planification", CInt(Jours_Planification)),
            New XElement("Compte", Compte),
            New XElement("MotPasse", MotPasse))
        x.Save(Chemin)
    End Sub

    ''' <summary>
    ''' Deletes the file. Returns True when that failed.
    ''' </summary>
    Public Function Suppression() As Boolean
        Try
            IO.File.Delete(Chemin)
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

End Class
