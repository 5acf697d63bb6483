Imports Calrevo.PlanificateurTache

''' <summary>
''' Every task this class creates starts with cst_BaseNom, which is how GetListeTache tells them
''' apart from other tasks.
''' </summary>
Public Class claPlanificationTache
    Private _oPlanification As CollectionTache

    Private Const cst_BaseNom As String = "MelsaRio_"
    Private Const cst_Complement As String = "Config_"
    Private Const cst_FormatNumerotation As String = "000"

    Sub New()
        _oPlanification = New CollectionTache
    End Sub

    'Retoune le nom de la tache à partir du Id de la configuration
    Private Function getNomTache(ByVal p_IdConfiguration As Integer) As String
        ' Id 5 gives "MelsaRio_Config_005"; Ids above 999 keep all digits, e.g. 1234 gives
        ' "MelsaRio_Config_1234".
        Return cst_BaseNom & cst_Complement & Format(p_IdConfiguration, cst_FormatNumerotation)
    End Function

    'Retoune le nom de la tache à partir d'un nom donné
    Private Function getNomTache(ByVal p_NomTache As String) As String
        ' Only the base prefix is added, so p_NomTache must hold the rest of the name, such as
        ' "Config_005".
        Return cst_BaseNom & p_NomTache
    End Function

    'On retourne une liste des tâches
    Public Function GetListeTache() As List(Of Calrevo.PlanificateurTache.Tache)
        Dim oListe As List(Of Calrevo.PlanificateurTache.Tache) = New List(Of Calrevo.PlanificateurTache.Tache)
        Try
            ' Any failure during enumeration yields an empty list rather than a partial one.
            For Each oTache As Calrevo.PlanificateurTache.Tache In _oPlanification
                If oTache.Nom_Tache.StartsWith(cst_BaseNom) Then
                    oListe.Add(oTache)
                End If
            Next
        Catch ex As Exception
            oListe.Clear()
        End Try
        Return oListe
    End Function

    'On retourne la Tache (Planification) selon l'id de la configuration
    Public Function getTache(p_IdConfiguration As Integer) As Calrevo.PlanificateurTache.Tache
        ' Refreshing first lets a task created or removed elsewhere be seen; the name overload
        ' does not refresh.
        _oPlanification.Refresh()
        Return _oPlanification.Item(getNomTache(p_IdConfiguration))
    End Function

    'On retourne la Tache (Planification) selon un nom donné
    Public Function getTache(p_Nom As String) As Calrevo.PlanificateurTache.Tache
        Return _oPlanification.Item(getNomTache(p_Nom))
    End Function

    'Permet d'ajouter une planification
    Public Function AjouterTache(p_Configuration As claConfiguration, p_User As String, p_Pwd As String) As Boolean
        Dim blnSucces As Boolean


        Try
            blnSucces = True

            'si la planification n'existe pas, on la crée
            Dim oTache = _oPlanification.Add(getNomTache(p_Configuration.Identifiant))


            'on controles si on a réussit à créer une planification
            If oTache IsNot Nothing Then
                oTache.Repertoire_Travail = My.Application.Info.DirectoryPath
                oTache.Nom_Application = My.Application.Info.AssemblyName & ".EXE"
                ' The scheduled run starts this same executable with the configuration Id, e.g.
                ' "/config:5".
                oTache.Ligne_Commande = "/config:" & p_Configuration.Identifiant
                oTache.Flags = 0
                oTache.Interval_Reessaie_Erreur = 0
                oTache.Nb_Reessaie_Erreur = 0

                'on indique si la planification est désactivée
                If Not p_Configuration.Planification_Active Then
                    ' This is an assignment, not an Or, so it must stay before the logged-on flag
                    ' is combined in.
                    oTache.Flags = Tache.TaskFlags.TASK_FLAG_DISABLED
                End If

                's'il faut exécuter seulement si l'utilisateur est connecté
                If p_Configuration.ExecutionSiLoguer Then
                    oTache.Flags = oTache.Flags Or Tache.TaskFlags.TASK_FLAG_RUN_ONLY_IF_LOGGED_ON
                End If

                ''On ajoute un déclencheur (horaire) à la tache
                Dim oDeclencheur = oTache.Declencheurs.Ajouter()
                If oDeclencheur IsNot Nothing Then
                    'la configuration du Déclencheur
                    'Note: on masque l'heure de planification (Ceci dit, la première journée a exécuter sera 
                    'la journée suivante)
                    oDeclencheur.PermierJour = Now.AddDays(-1)
                    oDeclencheur.HeureDemarrage = p_Configuration.Heure_Planification
                    oDeclencheur.TriggerType = Declencheur.Type_Planification.Hebdomadaire 'declencheur hebdomadaire}
                    oDeclencheur.DayOfTheWeek = p_Configuration.Jours_Planification
                    'la durree en minute avant que ceci fasse "Time Out"
                    oDeclencheur.Duration = 120
                    'on arrête la tache à la fin de la durée
                    oDeclencheur.Flags = Declencheur.TriggerFlags.TASK_TRIGGER_FLAG_KILL_AT_DURATION_END
                    ' Saves the trigger settings; each run is limited to 120 minutes and stopped
                    ' when that time ends.
                    oDeclencheur.Update()
                Else
                    ' The task is still saved below, without this trigger, yet the call reports
                    ' failure.
                    blnSucces = False
                End If

                'mise à jour du tables des déclencheurs de la tache (pour la mise a hour de la configuration de la planification
                oTache.Declencheurs.Refresh()

                'l'information d'accès à la tache (windows login & password)
                oTache.SetAccountInfo(p_User, p_Pwd)
                ' Only the account name is kept in the configuration; the password goes to the
                ' task alone. This is set before Save, so it stays changed if Save throws.
                p_Configuration.Compte = p_User

                'on enregistre la tache dans les planifications de taches
                oTache.Save()
            Else
                blnSucces = False
            End If
        Catch ex As Exception
            ' Any exception, including one from Save, gives False.
            blnSucces = False
        End Try

        'On retourne si la modification du stockage à réussit
        Return blnSucces

    End Function

    'Permet de supprimer une planification
    Public Function SupprimerTache(p_Configuration As claConfiguration) As Boolean
        ' Returns False when no task carries this configuration's name.
        Dim blnSucces As Boolean = True
        Try

            'On vérifie si la tache existe
            If _oPlanification.Item(getNomTache(p_Configuration.Identifiant)) IsNot Nothing Then
                'on supprime la planification
                _oPlanification.Remove(getNomTache(p_Configuration.Identifiant))
            Else
                blnSucces = False
            End If

            ' Refreshed so later lookups no longer find the removed task.
            _oPlanification.Refresh()
        Catch ex As Exception
            blnSucces = False
        End Try

        'On retourne si la modification du stockage à réussit
        Return blnSucces
    End Function

    'On fait une modification de la planification
    Public Function ModifierTache(p_configuration As claConfiguration, p_User As String, p_Pwd As String) As Boolean
        'si la tache existe, on doit l'effacer (la resauvegarder par la suite)
        If getTache(p_configuration.Identifiant) IsNot Nothing Then
            ' Replacement is remove then add; if the add fails, no task remains for this
            ' configuration.
            If SupprimerTache(p_configuration) Then
                'si on a effectivement supprimer la tache, on la sauvegarde
                If Not AjouterTache(p_configuration, p_User, p_Pwd) Then
                    Return False
                End If
            Else
                Return False
            End If
        Else
            'si la tache n'existe pas, on l'ajoute
            If Not AjouterTache(p_configuration, p_User, p_Pwd) Then
                Return False
            End If
        End If
        Return True
    End Function

End Class
