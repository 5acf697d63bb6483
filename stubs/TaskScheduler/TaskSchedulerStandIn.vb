' STAND-IN for the Windows Task Scheduler, which these machines lack. It is not the real host: it
' keeps each task as an XML file in a folder (MELSARIO_TASKS, or TaskSchedulerStandIn in the common
' application data), and Run starts the task's program in its working folder with its command line
' (a .exe through mono) and records its state and exit code. Firing tasks at their hour is left out.
Imports System.IO
Imports System.Xml.Serialization

Namespace Global.TaskSchedulerStandIn

    Public Class TriggerRecord
        Public BeginDay As Date
        Public StartTime As Date
        Public TriggerType As Integer
        Public DaysOfWeek As Integer
        Public DurationMinutes As Integer
        Public Flags As Integer
    End Class

    Public Class TaskRecord
        Public Const STATE_READY As Integer = 267008
        Public Const STATE_RUNNING As Integer = 267009
        Public Const STATE_DISABLED As Integer = 267010
        Public Const STATE_HAS_NOT_RUN As Integer = 267011

        Public Name As String = ""
        Public WorkingDirectory As String = ""
        Public ApplicationName As String = ""
        Public Parameters As String = ""
        Public Flags As Integer
        Public Account As String = ""
        Public RetryInterval As Integer
        Public RetryCount As Integer
        Public Triggers As New List(Of TriggerRecord)
        Public HasRun As Boolean
        Public Running As Boolean
        Public ExitCode As Integer
    End Class

    Public Class Scheduler

        Public Const FLAG_DISABLED As Integer = &H4

        Public Shared ReadOnly Property Folder As String
            Get
                Dim strFolder As String = Environment.GetEnvironmentVariable("MELSARIO_TASKS")
                If String.IsNullOrEmpty(strFolder) Then strFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaskSchedulerStandIn")
                Directory.CreateDirectory(strFolder)
                Return strFolder
            End Get
        End Property

        Private Shared ReadOnly _Serializer As New XmlSerializer(GetType(TaskRecord))
        Private Shared ReadOnly _Lock As New Object

        Private Shared Function FileOf(ByVal p_Name As String) As String
            Return Path.Combine(Folder, p_Name & ".task.xml")
        End Function

        Public Shared Function Names() As List(Of String)
            Dim l As New List(Of String)
            For Each f As String In Directory.GetFiles(Folder, "*.task.xml")
                l.Add(Path.GetFileName(f).Replace(".task.xml", ""))
            Next
            l.Sort()
            Return l
        End Function

        Public Shared Function Load(ByVal p_Name As String) As TaskRecord
            SyncLock _Lock
                If Not File.Exists(FileOf(p_Name)) Then Return Nothing
                Using s As FileStream = File.OpenRead(FileOf(p_Name))
                    Return CType(_Serializer.Deserialize(s), TaskRecord)
                End Using
            End SyncLock
        End Function

        Public Shared Sub Save(ByVal p_Task As TaskRecord)
            SyncLock _Lock
                Using s As FileStream = File.Create(FileOf(p_Task.Name))
                    _Serializer.Serialize(s, p_Task)
                End Using
            End SyncLock
        End Sub

        Public Shared Sub Delete(ByVal p_Name As String)
            ' Deleting a task that has no file does nothing here, because File.Delete ignores a
            ' missing file, whereas deleting an unknown task in the Task Scheduler fails.
            File.Delete(FileOf(p_Name))
        End Sub

        ''' <summary>
        ''' State code of a task: disabled, running, ready (has run) or has not run.
        ''' </summary>
        Public Shared Function Status(ByVal p_Task As TaskRecord) As Integer
            If (p_Task.Flags And FLAG_DISABLED) <> 0 Then Return TaskRecord.STATE_DISABLED
            If p_Task.Running Then Return TaskRecord.STATE_RUNNING
            Return If(p_Task.HasRun, TaskRecord.STATE_READY, TaskRecord.STATE_HAS_NOT_RUN)
        End Function

        ''' <summary>
        ''' Starts the task's program now. The task shows running until the program ends, then
        ''' ready with the program's exit code.
        ''' </summary>
        Public Shared Sub Run(ByVal p_Name As String)
            Dim t As TaskRecord = Load(p_Name)
            If t Is Nothing Then Throw New FileNotFoundException(p_Name)
            Dim strProgram As String = Path.Combine(t.WorkingDirectory, t.ApplicationName)
            For Each f As String In Directory.GetFiles(t.WorkingDirectory)
                If String.Equals(Path.GetFileName(f), t.ApplicationName, StringComparison.OrdinalIgnoreCase) Then strProgram = f
            Next
            Dim oInfo As New ProcessStartInfo With {.WorkingDirectory = t.WorkingDirectory, .UseShellExecute = False}
            If strProgram.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) AndAlso Environment.OSVersion.Platform = PlatformID.Unix Then
                oInfo.FileName = "mono"
                oInfo.Arguments = """" & strProgram & """ " & t.Parameters
            Else
                oInfo.FileName = strProgram
                oInfo.Arguments = t.Parameters
            End If
            ' The program starts at once under the account running this code: the task's Account
            ' is kept but not used, and Flags are not checked, so a disabled task runs too. The
            ' Windows Task Scheduler runs a task's program under the task's own account.
            Dim oProcess As Process = Process.Start(oInfo)
            t.Running = True
            Save(t)
            Dim oWatcher As New Threading.Thread(Sub()
                                                     oProcess.WaitForExit()
                                                     Dim tDone As TaskRecord = Load(p_Name)
                                                     If tDone Is Nothing Then Exit Sub
                                                     tDone.Running = False
                                                     tDone.HasRun = True
                                                     tDone.ExitCode = oProcess.ExitCode
                                                     Save(tDone)
                                                 End Sub)
            oWatcher.IsBackground = True
            oWatcher.Start()
        End Sub

    End Class

End Namespace
