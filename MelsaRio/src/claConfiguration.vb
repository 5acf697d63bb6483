Imports System.ComponentModel
Imports CalreVo.Kernel

''' <summary>
''' One backup configuration, kept in its own file MelsaRio.Config.NN.xml in the product's common
''' data folder. A new configuration has the identifier -1 until it is saved.
''' </summary>
Public Class claConfiguration

    ''' <summary>
    ''' Common start of every configuration file name. Chemin appends the two-digit identifier to
    ''' it, and Enregistrement strips it off again to read identifiers back from existing file
    ''' names.
    ''' </summary>
    Private Const cst_Prefixe As String = "MelsaRio.Config."

    ''' <summary>
    ''' -1 marks a configuration that has not been saved yet, and 0 marks the placeholder of an
    ''' empty collection. Any other value names the file MelsaRio.Config.NN.xml that holds the
    ''' configuration.
    ''' </summary>
    Private _intIdentifiant As Integer
    Private _strDescription As String = ""
    Private _eLogiciel As e_Logiciels = e_Logiciels.Aucun
    Private _strServeur As String = ""
    Private _strBase As String = ""
    Private _strRepertoire_Destination As String = ""
    ''' <summary>
    ''' One kept backup by default. The value is read back through CShort, so a stored number above
    ''' 32767 makes loading throw.
    ''' </summary>
    Private _shtNombre_Sauvegarde_Concervee As Short = 1
    Private _blnPlanification_Active As Boolean
    Private _blnExecutionSiLoguer As Boolean
    Private _dteHeure_Planification As Date
    Private _eJours_Planification As Calrevo.PlanificateurTache.Declencheur.Jours
    Private _strCompte As String = ""
    Private _strMotPasse As String = ""

    Public Sub New()
        ' Starts as unsaved, so Enregistrement will pick a free identifier. The planned time
        ' defaults to 22:00 of the current day.
        Identifiant = -1
        Heure_Planification = Today.AddHours(22)
    End Sub

    ''' <summary>
    ''' Loads the file p_strNomFichier of the data folder. An empty name gives the placeholder
    ''' configuration 0 of an empty collection.
    ''' </summary>
    Public Sub New(ByVal p_strNomFichier As String)
        ' The defaults are set first, so the placeholder path returns a configuration where every
        ' value except the identifier is a default.
        Me.New()
        If p_strNomFichier.Length = 0 Then
            Identifiant = 0
            Exit Sub
        End If
        ' Elements are looked up by name, so their order in the file does not matter. A missing
        ' numeric, boolean or date element makes its conversion throw and the constructor fails. A
        ' missing text element only leaves its property Nothing.
        Dim oXml As XElement = XElement.Load(claXmlIniManager.Get_CommonAppData_Path & "\" & p_strNomFichier)
        Identifiant = CInt(oXml.Element("Identifiant"))
        Description = CStr(oXml.Element("Description"))
        Logiciel = CType(CInt(oXml.Element("Logiciel")), e_Logiciels)
        Serveur = CStr(oXml.Element("Serveur"))
        Base = CStr(oXml.Element("Base"))
        Repertoire_Destination = CStr(oXml.Element("Repertoire_Destination"))
        Nombre_Sauvegarde_Concervee = CShort(CInt(oXml.Element("Nombre_Sauvegarde_Concervee")))
        Planification_Active = CBool(oXml.Element("Planification_Active"))
        ExecutionSiLoguer = CBool(oXml.Element("ExecutionSiLoguer"))
        ' Read with the invariant culture to match the sortable "s" form (yyyy-MM-ddTHH:mm:ss)
        ' that Enregistrement writes, whatever the machine's regional settings are.
        Heure_Planification = Date.Parse(CStr(oXml.Element("Heure_Planification")), Globalization.CultureInfo.InvariantCulture)
        ' Converted back from the integer that Enregistrement stores for the combination of days.
        Jours_Planification = CType(CInt(oXml.Element("Jours_Planification")), Calrevo.PlanificateurTache.Declencheur.Jours)
        Compte = CStr(oXml.Element("Compte"))
        MotPasse = CStr(oXml.Element("MotPasse"))
    End Sub

    ''' <summary>
    ''' A copy to be saved as a new configuration.
    ''' </summary>
    Public Sub New(ByVal p_Source As claConfiguration)
        ' Identifiant stays -1 from Me.New, so saving the copy creates a new file instead of
        ' overwriting the source's file.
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
        Get
            Return _intIdentifiant
        End Get
        Set(value As Integer)
            _intIdentifiant = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return _strDescription
        End Get
        Set(value As String)
            _strDescription = value
        End Set
    End Property

    Public Property Logiciel As e_Logiciels
        Get
            Return _eLogiciel
        End Get
        Set(value As e_Logiciels)
            _eLogiciel = value
        End Set
    End Property

    Public Property Serveur As String
        Get
            Return _strServeur
        End Get
        Set(value As String)
            _strServeur = value
        End Set
    End Property

    Public Property Base As String
        Get
            Return _strBase
        End Get
        Set(value As String)
            _strBase = value
        End Set
    End Property

    Public Property Repertoire_Destination As String
        Get
            Return _strRepertoire_Destination
        End Get
        Set(value As String)
            _strRepertoire_Destination = value
        End Set
    End Property

    Public Property Nombre_Sauvegarde_Concervee As Short
        Get
            Return _shtNombre_Sauvegarde_Concervee
        End Get
        Set(value As Short)
            _shtNombre_Sauvegarde_Concervee = value
        End Set
    End Property

    Public Property Planification_Active As Boolean
        Get
            Return _blnPlanification_Active
        End Get
        Set(value As Boolean)
            _blnPlanification_Active = value
        End Set
    End Property

    Public Property ExecutionSiLoguer As Boolean
        Get
            Return _blnExecutionSiLoguer
        End Get
        Set(value As Boolean)
            _blnExecutionSiLoguer = value
        End Set
    End Property

    Public Property Heure_Planification As Date
        Get
            Return _dteHeure_Planification
        End Get
        Set(value As Date)
            _dteHeure_Planification = value
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides this property, like MotPasse, from any property grid bound to this
    ''' object.
    ''' </summary>
    <Browsable(False)> Public Property Jours_Planification As Calrevo.PlanificateurTache.Declencheur.Jours
        Get
            Return _eJours_Planification
        End Get
        Set(value As Calrevo.PlanificateurTache.Declencheur.Jours)
            _eJours_Planification = value
        End Set
    End Property

    Public Property Compte As String
        Get
            Return _strCompte
        End Get
        Set(value As String)
            _strCompte = value
        End Set
    End Property

    <Browsable(False)> Public Property MotPasse As String
        Get
            Return _strMotPasse
        End Get
        Set(value As String)
            _strMotPasse = value
        End Set
    End Property

    Private ReadOnly Property Chemin As String
        Get
            ' Identifier 5 gives MelsaRio.Config.05.xml. Format keeps every digit beyond two, so
            ' 123 gives MelsaRio.Config.123.xml, and the placeholder 0 maps to
            ' MelsaRio.Config.00.xml.
            Return claXmlIniManager.Get_CommonAppData_Path & "\" & cst_Prefixe & Format(Identifiant, "00") & ".xml"
        End Get
    End Property

    ''' <summary>
    ''' Writes the file. A new configuration first takes the identifier after the highest one
    ''' found in the folder.
    ''' </summary>
    Public Sub Enregistrement()
        ' Only -1 triggers numbering. A configuration loaded from its file, or the placeholder 0,
        ' keeps its identifier and rewrites the file of that identifier.
        If Identifiant = -1 Then
            Identifiant = 1
            ' Example with files 01 and 03 in the folder: starting at 1, the file 01 raises the
            ' value to 2 and 03 raises it to 4. In the other order, 03 gives 4 and 01 is then
            ' ignored. Either way the result is the highest identifier found plus one, and an
            ' empty folder gives 1.
            For Each strFichier As String In IO.Directory.GetFiles(claXmlIniManager.Get_CommonAppData_Path, cst_Prefixe & "*.xml")
                Dim intId As Integer
                ' A suffix that is not a whole number, such as in MelsaRio.Config.old.xml, fails
                ' TryParse and is skipped.
                If Integer.TryParse(IO.Path.GetFileNameWithoutExtension(strFichier).Substring(cst_Prefixe.Length), intId) AndAlso intId >= Identifiant Then
                    Identifiant = intId + 1
                End If
            Next
        End If
        ' Enum values are stored as integers and the time in the invariant sortable format, which
        ' is what the loading constructor parses back. The element names must match the ones it
        ' looks up.
        Dim oXml As New XElement("Configuration",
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
        ' Overwrites any existing file with the same identifier.
        oXml.Save(Chemin)
    End Sub

    ''' <summary>
    ''' Deletes the file. Returns True when that failed.
    ''' </summary>
    Public Function Suppression() As Boolean
        Try
            ' File.Delete raises no error when the file is already gone, so that case reports
            ' success. A locked file or denied access gives True.
            IO.File.Delete(Chemin)
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

End Class
