Option Infer On

Imports System.Reflection
Imports System.Resources
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace MelsaRio
Module Main

    ' ----------------------- '
    ' déclaration sous-bloc   '
    ' ----------------------- '
    Private w_Bag As claBag

    ' ----------------------- '
    ' Code du sous-bloc       '
    ' ----------------------- '
    ''' <summary>
    ''' Point d'entrée principal de l'application 
    ''' récupère les paramètres en entré
    ''' les paramètres supportés sont
    '''     - '/config:<identifiant de configuration>' pour exécuter une sauvegarde planifiée
    '''     ex : /config:101
    ''' </summary>
    ''' <param name="args"></param>
    <STAThread()> _
    Public Sub Main(ByVal args() As String)

        w_Bag = New claBag()

        'Stockage du current UI 
        My.Application.ChangeUICulture(w_Bag.Localisation.Language)
        w_Bag.Localisation.ReadLanguage()

        Try

            'lancement du journal u au démarrage de l'application
            w_Bag.Journal.ChargeJournal()

            w_Bag.Journal.Ajoute_Evenement(e_SectionsLogs.Application, w_Bag.Localisation.GetText(e_sLoc.Tous, "_#0112", "Démarrage de l'application"))

            ' Any argument means scheduled mode, and no window is shown.
            If args.Length > 0 Then

                Dim _config As String
                Dim w_Capture As Text.RegularExpressions.Match

                'l'ouverture de l'application est effectuée via une tâche planifiée
                For Each _config In args
                    ' There is no end anchor, so "/config:101abc" still matches and captures
                    ' "/config:101".
                    w_Capture = Regex.Match(_config, "^/config:[0-9]{1,}")

                    ' Exit codes are 0 for success, 1 for a bad argument, 2 for a failed backup
                    ' and 5 for an unexpected error. Each argument overwrites the code, so the
                    ' last one decides.
                    If w_Capture.Length > 0 Then

                        ' "/config:" is 8 characters, so Right keeps the digits. For example
                        ' "/config:101" has length 11, and 11 - 8 = 3 gives "101", which becomes
                        ' 101.
                        If Not w_Bag.Sauvegarde(CInt(Right(w_Capture.Captures(0).Value, Len(w_Capture.Captures(0).Value) - 8)), False, "") Then
                            Environment.ExitCode = 2
                        Else
                            Environment.ExitCode = 0
                        End If

                    Else
                        'erreur
                        w_Bag.Journal.Ajoute_Evenement(e_SectionsLogs.Application, w_Bag.Localisation.GetText(e_sLoc.Tous, "_#0115", "Erreur dans les paramètres"))
                        Environment.ExitCode = 1

                    End If

                Next

            Else


                ' Visual styles must be enabled before any form is created.
                Application.EnableVisualStyles()
                Application.DoEvents()
                Dim w_Frm As frm_Main = New frm_Main(w_Bag)

                ' --------------------------------------------------------------------
                'Initialisation utilisateur 
                ' --------------------------------------------------------------------

                ' initialisation processus ( appels chargement, contrôles, autres)
                ' afichage splash-screen
                Dim w_Screen As frmDemarrage = New frmDemarrage()
                ' DoEvents lets the splash paint before TermineChargement runs on this thread.
                w_Screen.Show()
                Application.DoEvents()
                w_Bag.TermineChargement()

                'Localisation de la form
                w_Frm.Formulaire_Configurer()

                ' démarrage de l'application
                w_Frm.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
                w_Screen.Close()
                Application.Run(w_Frm)

                ' destruction du formulaire
                w_Frm.Dispose()

                Environment.ExitCode = 0
            End If

        Catch ex As Exception
            w_Bag.Journal.Ajoute_Evenement(e_SectionsLogs.Application, w_Bag.Localisation.GetText(e_sLoc.Tous, "_#0000", "Application general error -- %1", ex.Message), Application.ProductName, "9999", e_NiveauLog.Critique)
            Environment.ExitCode = 5
        End Try

        ' This is reached on every path, including after the Catch.
        w_Bag.Journal.Ajoute_Evenement(e_SectionsLogs.Application, w_Bag.Localisation.GetText(e_sLoc.Tous, "_#0116", "Fin de l'application"))
        w_Bag.Journal.Sauvegarde()

    End Sub

End Module
End Namespace
