Imports TaskSchedulerStandIn

Namespace Global.Calrevo.PlanificateurTache

    ''' <summary>
    ''' The tasks of the scheduler, by name.
    ''' </summary>
    Public Class CollectionTache
        Implements IEnumerable(Of Tache)

        ''' <summary>
        ''' Names as read by the last Refresh. Enumeration walks this list, so tasks added or
        ''' removed in the scheduler afterwards are not seen until Refresh is called again.
        ''' </summary>
        Private _lstNoms As List(Of String)

        Public Sub New()
            ' The constructor fills _lstNoms before the collection can be enumerated; without it
            ' GetEnumerator would loop over Nothing and throw.
            Refresh()
        End Sub

        Public Sub Refresh()
            _lstNoms = Scheduler.Names()
        End Sub

        ''' <summary>
        ''' The saved task p_strNom, or Nothing.
        ''' </summary>
        Public Function Item(ByVal p_strNom As String) As Tache
            ' Nothing is cached: each call builds a new Tache around whatever Scheduler.Load
            ' returns, so two calls for one name give separate wrappers.
            Dim oTache As TaskRecord = Scheduler.Load(p_strNom)
            ' A missing task gives Nothing rather than a Tache, because Tache's constructor builds
            ' a CollectionDeclencheur that reads Triggers from the record at once.
            Return If(oTache Is Nothing, Nothing, New Tache(oTache))
        End Function

        ''' <summary>
        ''' A new task p_strNom, registered by its Save.
        ''' </summary>
        Public Function Add(ByVal p_strNom As String) As Tache
            ' The record exists only in memory until Save on the returned Tache. The name is not
            ' put into _lstNoms, so enumeration does not show it before a Refresh.
            Return New Tache(New TaskRecord With {.Name = p_strNom})
        End Function

        Public Sub Remove(ByVal p_strNom As String)
            ' _lstNoms keeps the name until Refresh; GetEnumerator's Nothing check drops it only
            ' if loading it then gives Nothing.
            Scheduler.Delete(p_strNom)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Tache) Implements IEnumerable(Of Tache).GetEnumerator
            ' The whole list is built at once, one load per name, so the count can be below
            ' _lstNoms.Count when some names load as Nothing.
            Dim lst As New List(Of Tache)
            For Each strNom As String In _lstNoms
                Dim oTache As Tache = Item(strNom)
                If oTache IsNot Nothing Then lst.Add(oTache)
            Next
            Return lst.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            ' The non-generic enumerator goes through the typed one, so both skip the same names.
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A scheduled task: the program it starts, how, and when.
    ''' </summary>
    Public Class Tache

        ''' <summary>
        ''' Values go to the record unchanged and can be combined with Or. The getter casts rather
        ''' than filters, so bits this enum does not name survive a read and write.
        ''' </summary>
        <Flags()> Public Enum TaskFlags
            TASK_FLAG_DISABLED = &H4
            TASK_FLAG_RUN_ONLY_IF_LOGGED_ON = &H2000
        End Enum

        ''' <summary>
        ''' Every property reads and writes this record directly; nothing reaches the scheduler
        ''' until Save.
        ''' </summary>
        Private ReadOnly _oTache As TaskRecord
        ''' <summary>
        ''' Built once from the same record, so it holds the triggers present at construction.
        ''' Triggers added by Declencheur.Update appear in it only after Declencheurs.Refresh.
        ''' </summary>
        Private ReadOnly _oDeclencheurs As CollectionDeclencheur

        Friend Sub New(ByVal p_oTache As TaskRecord)
            _oTache = p_oTache
            _oDeclencheurs = New CollectionDeclencheur(p_oTache)
        End Sub

        Public ReadOnly Property Nom_Tache As String
            Get
                Return _oTache.Name
            End Get
        End Property

        Public Property Repertoire_Travail As String
            Get
                Return _oTache.WorkingDirectory
            End Get
            Set(ByVal value As String)
                _oTache.WorkingDirectory = value
            End Set
        End Property

        Public Property Nom_Application As String
            Get
                Return _oTache.ApplicationName
            End Get
            Set(ByVal value As String)
                _oTache.ApplicationName = value
            End Set
        End Property

        Public Property Ligne_Commande As String
            Get
                Return _oTache.Parameters
            End Get
            Set(ByVal value As String)
                _oTache.Parameters = value
            End Set
        End Property

        Public Property Flags As TaskFlags
            Get
                Return CType(_oTache.Flags, TaskFlags)
            End Get
            Set(ByVal value As TaskFlags)
                _oTache.Flags = value
            End Set
        End Property

        Public Property Interval_Reessaie_Erreur As Integer
            Get
                Return _oTache.RetryInterval
            End Get
            Set(ByVal value As Integer)
                _oTache.RetryInterval = value
            End Set
        End Property

        Public Property Nb_Reessaie_Erreur As Integer
            Get
                Return _oTache.RetryCount
            End Get
            Set(ByVal value As Integer)
                _oTache.RetryCount = value
            End Set
        End Property

        Public ReadOnly Property Declencheurs As CollectionDeclencheur
            Get
                Return _oDeclencheurs
            End Get
        End Property

        ''' <summary>
        ''' 267008 ready, 267009 running, 267010 disabled, 267011 has not run.
        ''' </summary>
        Public ReadOnly Property Etat As Integer
            Get
                ' The state is asked of the scheduler on every read, not kept on the record, so
                ' two reads can differ.
                Return Scheduler.Status(_oTache)
            End Get
        End Property

        Public ReadOnly Property Code_Sortie As Integer
            Get
                Return _oTache.ExitCode
            End Get
        End Property

        ''' <summary>
        ''' The Windows account the task runs as. The stand-in scheduler runs every task as the
        ''' current user, so it keeps the account name and has no use for the password.
        ''' </summary>
        Public Sub SetAccountInfo(ByVal p_strCompte As String, ByVal p_strMotPasse As String)
            ' Only the account goes on the record, and it reaches the scheduler with the next
            ' Save.
            _oTache.Account = p_strCompte
        End Sub

        Public Sub Save()
            ' Writes the record, with any triggers added by Declencheur.Update, to the scheduler.
            ' Property edits made without calling it stay only in memory.
            Scheduler.Save(_oTache)
        End Sub

        Public Sub Run()
            Scheduler.Run(_oTache.Name)
            ' Running is set only after Scheduler.Run returns; if Run throws, the record is left
            ' unchanged.
            _oTache.Running = True
        End Sub
    End Class

    ''' <summary>
    ''' The triggers of a task.
    ''' </summary>
    Public Class CollectionDeclencheur
        Implements IEnumerable(Of Declencheur)

        ''' <summary>
        ''' This is the owning Tache's own record, so Declencheur.Update adds new triggers to the
        ''' list that Tache.Save writes.
        ''' </summary>
        Private ReadOnly _oTache As TaskRecord
        ''' <summary>
        ''' The wrappers from the last Refresh. Count and enumeration read this list, not
        ''' _oTache.Triggers, so they lag behind an Update until Refresh.
        ''' </summary>
        Private _lst As New List(Of Declencheur)

        Friend Sub New(ByVal p_oTache As TaskRecord)
            _oTache = p_oTache
            Refresh()
        End Sub

        ''' <summary>
        ''' A new trigger, added to the task by its Update.
        ''' </summary>
        Public Function Ajouter() As Declencheur
            ' Passing Nothing marks the trigger as new. It is in neither the record nor _lst until
            ' its Update, and in _lst only after a later Refresh.
            Return New Declencheur(_oTache, Nothing)
        End Function

        Public Sub Refresh()
            ' A new list replaces the old one, so enumerators taken earlier keep walking the old
            ' wrappers. Each existing record gets a wrapper that is not marked new.
            _lst = New List(Of Declencheur)
            For Each oRecord As TriggerRecord In _oTache.Triggers
                _lst.Add(New Declencheur(_oTache, oRecord))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _lst.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Declencheur) Implements IEnumerable(Of Declencheur).GetEnumerator
            Return _lst.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' When a task starts: from PermierJour on, at HeureDemarrage, on the days of DayOfTheWeek for
    ''' a weekly trigger.
    ''' </summary>
    Public Class Declencheur

        ''' <summary>
        ''' Sunday is 1 here, while e_Jours in Enumerations starts at Monday = 1, so days must be
        ''' mapped member by member between the two, not cast. For example, Lundi is 1 there and 2
        ''' here.
        ''' </summary>
        <Flags()> Public Enum Jours
            Dimanche = 1
            Lundi = 2
            Mardi = 4
            Mercredi = 8
            Jeudi = 16
            Vendredi = 32
            Samedi = 64
        End Enum

        Public Enum Type_Planification
            Unique = 0
            Quotidien = 1
            Hebdomadaire = 2
            Mensuel = 3
        End Enum

        <Flags()> Public Enum TriggerFlags
            TASK_TRIGGER_FLAG_HAS_END_DATE = 1
            TASK_TRIGGER_FLAG_KILL_AT_DURATION_END = 2
            TASK_TRIGGER_FLAG_DISABLED = 4
        End Enum

        Private ReadOnly _oTache As TaskRecord
        Private ReadOnly _oRecord As TriggerRecord
        ''' <summary>
        ''' True only for a trigger made by Ajouter; Update adds the record to the task only in that
        ''' case.
        ''' </summary>
        Private ReadOnly _blnNouveau As Boolean

        Friend Sub New(ByVal p_oTache As TaskRecord, ByVal p_oRecord As TriggerRecord)
            _oTache = p_oTache
            _blnNouveau = p_oRecord Is Nothing
            ' A new trigger gets a blank record; this is the record Update later adds to the task.
            _oRecord = If(p_oRecord, New TriggerRecord)
        End Sub

        Public Property PermierJour As Date
            Get
                Return _oRecord.BeginDay
            End Get
            Set(ByVal value As Date)
                _oRecord.BeginDay = value
            End Set
        End Property

        Public Property HeureDemarrage As Date
            Get
                Return _oRecord.StartTime
            End Get
            Set(ByVal value As Date)
                _oRecord.StartTime = value
            End Set
        End Property

        Public Property TriggerType As Type_Planification
            Get
                Return CType(_oRecord.TriggerType, Type_Planification)
            End Get
            Set(ByVal value As Type_Planification)
                _oRecord.TriggerType = value
            End Set
        End Property

        Public Property DayOfTheWeek As Jours
            Get
                Return CType(_oRecord.DaysOfWeek, Jours)
            End Get
            Set(ByVal value As Jours)
                _oRecord.DaysOfWeek = value
            End Set
        End Property

        ''' <summary>
        ''' Minutes the task may run.
        ''' </summary>
        Public Property Duration As Integer
            Get
                Return _oRecord.DurationMinutes
            End Get
            Set(ByVal value As Integer)
                _oRecord.DurationMinutes = value
            End Set
        End Property

        Public Property Flags As TriggerFlags
            Get
                Return CType(_oRecord.Flags, TriggerFlags)
            End Get
            Set(ByVal value As TriggerFlags)
                _oRecord.Flags = value
            End Set
        End Property

        Public Sub Update()
            ' An existing trigger's edits already sit on a record in Triggers, so Update does
            ' nothing for it. The Contains check stops a second Update of a new trigger from
            ' adding it twice. The task still needs Save.
            If _blnNouveau AndAlso Not _oTache.Triggers.Contains(_oRecord) Then _oTache.Triggers.Add(_oRecord)
        End Sub
    End Class

End Namespace
