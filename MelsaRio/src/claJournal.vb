' Keeps a journal of events as an XML DataSet file that several processes can share. Loading reads
' the main file and purges events older than twelve months. It then merges and deletes every
' pending ".Diff.NN.log" change file, fills in section names and rewrites the main file. Saving
' writes only the rows this instance added or deleted into a new numbered change file, which a
' later load merges. Initialise creates the dataset and the section list, so it has to run before
' loading, adding, deleting or saving.
Imports CalreVo.Kernel

Public Class DefinitionLogAttribute
    Inherits Attribute

    Private _Type As String

    ''' <summary>
    ''' p_Type has no declared type, so it arrives as Object and is converted to String when stored;
    ''' ChargeTableauSections compares it with "Sections".
    ''' </summary>
    Public Sub New(p_Type)
        Me._Type = p_Type
    End Sub

    Public Property Type As String
        Get
            Return _Type
        End Get
        Set(value As String)
            _Type = value
        End Set
    End Property

End Class

Public MustInherit Class claJournal

    Private _strNomJournal As String
    Private _colSections As SortedList(Of Short, String)
    Private _dsJournal As dsJournal
    Private _strNomApplication As String

    Private _strRepertoire As String
    Private _strNomFichier As String
    ''' <summary>
    ''' The change file name and its stream are set by Sauvegarde; the stream is closed there once
    ''' the changes are written.
    ''' </summary>
    Private _strNomFichierDiff As String
    Private _fstreamFichierDiff As System.IO.FileStream

    ''' <summary>
    ''' Set once a change file has been written, so later calls to Sauvegarde return True without
    ''' writing again.
    ''' </summary>
    Private _blnSauvegarder As Boolean

    ''' <summary>
    ''' Called from Chargement with a section Id to refresh the names of sections already stored in
    ''' the file.
    ''' </summary>
    Public MustOverride Function getNomSection(p_ValEnum As Integer) As String
    Public MustOverride Function getNomSectionCourt(p_ValEnum As Integer) As String

    Public Sub New()
        ' The default journal lives in a vendor folder under common application data, named after
        ' the product, with the file "<ProductName>.log".
        _strRepertoire = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\Example Vendor\" & My.Application.Info.ProductName
        _strNomFichier = My.Application.Info.ProductName & ".log"
        _blnSauvegarder = False
    End Sub

    Public Sub New(p_strRepertoire As String)
        ' Me.New runs first so _blnSauvegarder is reset, then the folder given here replaces the
        ' default one.
        Me.New
        _strRepertoire = p_strRepertoire
        _strNomFichier = My.Application.Info.ProductName & ".log"
    End Sub

    Public Sub New(p_strRepertoire As String, p_strNomFichier As String)
        Me.New
        _strRepertoire = p_strRepertoire
        _strNomFichier = p_strNomFichier
    End Sub

    Public Property Nom_Application As String
        Get
            Return _strNomApplication
        End Get
        Set(value As String)
            _strNomApplication = value
        End Set
    End Property

    Public ReadOnly Property Journal As DataSet
        Get
            Return _dsJournal
        End Get
    End Property

    Public ReadOnly Property Sections As SortedList(Of Short, String)
        Get
            Return _colSections
        End Get
    End Property

    Public Function ChargeJournal() As Boolean
        Return ChargeJournal(_strRepertoire, _strNomFichier, -1)
    End Function

    Public Function ChargeJournal(p_strRepertoire As String, p_strNomFichier As String) As Boolean
        Return ChargeJournal(p_strRepertoire, p_strNomFichier, -1)
    End Function

    ''' <summary>
    ''' Stores the folder and file name, so Sauvegarde and Efface_Journal later act on the same
    ''' location. A missing file is created with the schema only. After loading, Premiere_ligne is
    ''' recomputed for each event and accepted, so the recomputation never shows up as a change in
    ''' the change file.
    ''' </summary>
    Public Function ChargeJournal(p_strRepertoire As String, p_strNomFichier As String, p_Section As Integer) As Boolean
        _strRepertoire = p_strRepertoire
        _strNomFichier = p_strNomFichier

        If System.IO.File.Exists(p_strRepertoire & "\" & p_strNomFichier) = False Then
            If Nouveau_Journal(p_strRepertoire, p_strNomFichier) = False Then
                Return False
            End If
        End If

        If Not Chargement(p_strRepertoire, p_strNomFichier, p_Section) Then Return False

        ' Gère la Première_Ligne
        Dim dregEvt As dsJournal.EvenementsRow
        For Each dregEvt In _dsJournal.Evenements
            dregEvt.Premiere_ligne = StringTools.Get_1stLine(dregEvt.Description, True)
        Next
        _dsJournal.AcceptChanges()
        Return True

    End Function

    ''' <summary>
    ''' Shorter overloads fill in the origin from Nom_Application, the code "0000" and the level
    ''' Evenement; the two-argument form also uses category 0.
    ''' </summary>
    Public Function Ajoute_Evenement(p_IdSection As Integer, p_IdCategorie As Integer, p_strDescription As String)
        Ajoute_Evenement(p_IdSection, p_IdCategorie, p_strDescription, _strNomApplication, "0000", e_NiveauLog.Evenement)
        Return True
    End Function

    Public Function Ajoute_Evenement(p_IdSection As Integer, p_strDescription As String)
        Ajoute_Evenement(p_IdSection, 0, p_strDescription, _strNomApplication, "0000", e_NiveauLog.Evenement)
        Return True
    End Function

    Public Function Ajoute_Evenement(p_IdSection As Integer, p_IdCategorie As Integer, p_strDescription As String, p_strOrigine As String, p_strCode As String, p_eNiveau As e_NiveauLog)
        Dim dregEvenement As dsJournal.EvenementsRow

        dregEvenement = _dsJournal.Evenements.NewEvenementsRow
        dregEvenement.Id_Section = p_IdSection
        dregEvenement.Id_Categorie = p_IdCategorie
        dregEvenement.Niveau = p_eNiveau
        dregEvenement.Origine = p_strOrigine
        dregEvenement.Description = p_strDescription
        dregEvenement.Code = p_strCode
        ' The row is stamped with the current local time and enters the table as Added, so it is
        ' part of the next change file.
        dregEvenement.DateHeure = Date.Now()
        dregEvenement.Premiere_ligne = StringTools.Get_1stLine(p_strDescription, True)

        _dsJournal.Evenements.AddEvenementsRow(dregEvenement)
        Return True
    End Function

    Public Function Ajoute_Evenement(ByVal p_IdSection As Integer, ByVal p_strDescription As String, p_strOrigine As String, p_strCode As String, p_eNiveau As e_NiveauLog)
        Return Ajoute_Evenement(p_IdSection, 0, p_strDescription, p_strOrigine, p_strCode, p_eNiveau)
    End Function

    Public Function Sauvegarde() As Boolean
        If _blnSauvegarder Then
            Return True
        End If

        Dim iCount As Integer
        iCount = 1
        ' Finds the first unused two-digit number: if Diff.01 and Diff.02 exist, iCount stops at 3
        ' and the file is Diff.03.
        While IO.File.Exists(_strRepertoire & "\" & My.Application.Info.ProductName & ".Diff." & Format(iCount, "00") & ".log")
            iCount += 1
        End While
        ' If OpenWrite throws because another process took that name meanwhile, the next number is
        ' tried; any other failure, such as a missing folder, ends the loop with no stream.
        Do
            _strNomFichierDiff = My.Application.Info.ProductName & ".Diff." & Format(iCount, "00") & ".log"
            Try
                _fstreamFichierDiff = System.IO.File.OpenWrite(_strRepertoire & "\" & _strNomFichierDiff)
                iCount = -1
            Catch ex As Exception
                iCount = If(IO.File.Exists(_strRepertoire & "\" & _strNomFichierDiff), iCount + 1, -1)
            End Try
        Loop While iCount <> -1

        ' With a blank folder or file name, or with no stream opened, nothing is marked saved and
        ' the function returns False.
        If _strRepertoire.Trim.Length > 0 And _strNomFichier.Trim.Length > 0 Then
            If Not (_fstreamFichierDiff Is Nothing) Then
                ' GetChanges keeps only rows changed since the last AcceptChanges, so the change
                ' file holds just the events added or deleted in this session; with none, it stays empty.
                If _dsJournal.HasChanges Then _dsJournal.GetChanges.WriteXml(_fstreamFichierDiff)
                _fstreamFichierDiff.Close()
                _blnSauvegarder = True
            End If
        End If
        Return _blnSauvegarder
    End Function

    ''' <summary>
    ''' Recreates the main file with the current dataset's schema, then builds a new dataset and
    ''' section list and reloads. Reloading also merges and deletes pending change files. Any
    ''' exception makes the result False.
    ''' </summary>
    Public Function Efface_Journal() As Boolean
        Dim blnReturn As Boolean

        blnReturn = False

        Try
            If IO.File.Exists(_strRepertoire & "\" & _strNomFichier) Then
                IO.File.Delete(_strRepertoire & "\" & _strNomFichier)
            End If
            Nouveau_Journal(_strRepertoire, _strNomFichier)
            Initialise()
            Chargement(_strRepertoire, _strNomFichier, -1)
            blnReturn = True
        Catch ex As Exception
        End Try

        Return blnReturn
    End Function

    Public Function Efface_Evenements(p_IdSection As Integer, p_IdCategorie As Integer)
        Dim dregEvt As dsJournal.EvenementsRow

        Try
            ' Matching rows are only marked Deleted, so the deletions go into the next change file
            ' rather than disappearing from the data set at once.
            For Each dregEvt In _dsJournal.Evenements.Select("Id_Section = " & p_IdSection.ToString & " AND Id_Categorie = " & p_IdCategorie.ToString)
                dregEvt.Delete()
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Sub Purge()
        ' Purge des evenements de plus de 12 mois
        Dim dtePurge As Date

        ' The cut-off is day 1 of the current month moved back twelve months: any day in month M
        ' of year Y gives day 1 of month M of year Y−1, and events at or before it are removed.
        dtePurge = New Date(Date.Today.Year, Date.Today.Month, 1)
        dtePurge = dtePurge.AddMonths(-12)
        Try
            ' Errors during selection or deletion are ignored and the purge simply stops.
            For Each dregEvt As dsJournal.EvenementsRow In _dsJournal.Evenements.Select("DateHeure <= " & SqlTools.PrepareDateTime(dtePurge))
                dregEvt.Delete()
            Next
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Initialise()
        ' The section list is filled before the dataset is replaced, and Nom_Application goes back
        ' to the product name, overwriting any earlier value.
        _colSections = New SortedList(Of Short, String)
        ChargeTableauSections()
        _dsJournal = New dsJournal
        Nom_Application = My.Application.Info.ProductName
    End Sub


#Region " ------ Gestion du Stockage "
    Private Function Chargement(p_strRepertoire As String, p_strNomFichier As String, p_Section As Integer) As Boolean
        Dim dregSection As dsJournal.SectionsRow
        Dim iOrdre As Short
        Dim dsTemp As dsJournal
        Dim fstreamFichierJournal As IO.FileStream = Nothing

        ' Chargement du fichier global
        Dim blnChargé As Boolean
        Dim i As Integer
        Dim dregEvt As dsJournal.EvenementsRow

        iOrdre = 0
        blnChargé = False
        i = 0

        dsTemp = New dsJournal

        ' The shared file may be held by another process; reading is tried up to 1001 times, 100
        ' ms apart, so about 100 seconds before giving up, leaving the file untouched.
        Do
            Try
                ' Rows are read into the shared _dsJournal, so a load made after Initialise starts
                ' from an empty dataset.
                _dsJournal.ReadXml(p_strRepertoire & "\" & p_strNomFichier)
                blnChargé = True
            Catch ex As Exception
                Threading.Thread.Sleep(100)
                i += 1
            End Try
        Loop While (blnChargé = False And i <= 1000)
        If Not blnChargé Then Return False

        ' Accepting here makes the loaded rows Unchanged, so the Purge deletions are the only
        ' pending changes until the next accept.
        _dsJournal.AcceptChanges()
        Purge()


        ' Commits the purge, so the old events leave the main file and never reach this session's
        ' change file.
        _dsJournal.AcceptChanges()

        ' Each change file written by another session is folded in. The file is deleted even when
        ' it is empty. A file that fails to read or merge is skipped without a message.
        For Each strFichier As String In IO.Directory.GetFiles(p_strRepertoire, My.Application.Info.ProductName & ".Diff.??.log")
            Try
                Dim oInfoFichier As IO.FileInfo
                oInfoFichier = New IO.FileInfo(strFichier)

                dsTemp.Clear()

                blnChargé = False
                If oInfoFichier.Length > 0 Then
                    dsTemp.ReadXml(strFichier)
                    blnChargé = True
                End If

                IO.File.Delete(strFichier)
                If blnChargé Then
                    ' Rows are copied field by field as new rows, so any Id they carry is not
                    ' copied.
                    For Each r As dsJournal.EvenementsRow In dsTemp.Evenements.Rows
                        dregEvt = _dsJournal.Evenements.NewEvenementsRow

                        dregEvt.Id_Categorie = r.Id_Categorie
                        dregEvt.Id_Section = r.Id_Section
                        dregEvt.Code = r.Code
                        dregEvt.DateHeure = r.DateHeure
                        dregEvt.Description = r.Description
                        dregEvt.Origine = r.Origine
                        dregEvt.Niveau = r.Niveau
                        dregEvt.Premiere_ligne = r.Premiere_ligne

                        _dsJournal.Evenements.Rows.Add(dregEvt)
                    Next
                End If

                ' Merged rows are accepted so they count as loaded data, not as this session's
                ' changes.
                _dsJournal.AcceptChanges()
            Catch ex As Exception

            End Try
        Next

        ' An empty Sections table is seeded from _colSections in ascending key order with Ordre 0,
        ' 1, 2 and so on, using the enum member name for both names. Otherwise only the names are
        ' refreshed from the derived class and the stored order stays.
        If _dsJournal.Sections.Rows.Count = 0 Then
            ' Si la table Section ne contient aucune ligne, on lit la table d'enumeration pour creer les Sections
            For Each intId As Short In _colSections.Keys
                dregSection = _dsJournal.Sections.NewRow
                dregSection.Id = intId
                dregSection.Nom = _colSections(intId)
                dregSection.Nom_court = _colSections(intId)
                dregSection.Ordre = iOrdre
                iOrdre += 1
                _dsJournal.Sections.AddSectionsRow(dregSection)
            Next
        Else
            For Each dregSection In _dsJournal.Sections.Rows
                dregSection.Nom = getNomSection(dregSection.Id)
                dregSection.Nom_court = getNomSectionCourt(dregSection.Id)
            Next
            _dsJournal.Sections.AcceptChanges()
        End If

        Try
            ' Truncate needs the file to exist; if the rewrite fails, the error is dropped and the
            ' load still reports success.
            fstreamFichierJournal = IO.File.Open(p_strRepertoire & "\" & p_strNomFichier, IO.FileMode.Truncate)
            _dsJournal.WriteXml(fstreamFichierJournal)
            fstreamFichierJournal.Close()
        Catch ex As Exception
            fstreamFichierJournal = Nothing
        End Try

        _dsJournal.AcceptChanges()
        Return True

    End Function

    Private Function Nouveau_Journal(p_strRepertoire As String, p_strNomFichier As String) As Boolean
        Dim fstreamFichierJournal As IO.FileStream = Nothing
        Try
            ' Append creates the file when it is missing; only the XML schema is written, so
            ' Chargement later reads an empty journal.
            fstreamFichierJournal = IO.File.Open(p_strRepertoire & "\" & p_strNomFichier, IO.FileMode.Append)
            If fstreamFichierJournal Is Nothing Then
                Return False
            Else
                _dsJournal.WriteXmlSchema(fstreamFichierJournal)
            End If
        Catch ex As Exception
            Return False
        Finally
            If Not (fstreamFichierJournal Is Nothing) Then
                fstreamFichierJournal.Flush()
                fstreamFichierJournal.Close()
            End If
            fstreamFichierJournal = Nothing
        End Try

        Return SetDroitsFichierJournal(p_strRepertoire, p_strNomFichier)
    End Function
#End Region

    Private Sub ChargeTableauSections()
        Dim objDefinitionLogAttribute As Object

        ' Scans the derived class's private instance fields for the attribute with Type
        ' "Sections". It then takes each enum member of that field's type, skipping "value__", the
        ' instance field every enum carries for its underlying value. The member value becomes a
        ' Short key and its name the text. A repeated value makes SortedList.Add throw.
        For Each f As Reflection.FieldInfo In Me.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each objDefinitionLogAttribute In f.GetCustomAttributes(GetType(DefinitionLogAttribute), True)
                If CType(objDefinitionLogAttribute, DefinitionLogAttribute).Type = "Sections" Then
                    Dim v As Reflection.FieldInfo
                    For Each v In f.FieldType.GetFields
                        If v.Name <> "value__" Then
                            _colSections.Add(v.GetValue(Me), v.Name)
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' As shown, it grants nothing and always reports success.
    ''' </summary>
    Private Function SetDroitsFichierJournal(p_strRepertoire As String, p_strNomFichier As String) As Boolean
        Return True
    End Function


End Class
