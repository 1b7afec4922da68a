''' <summary>
''' Shared queue that runs one task at a time. The next task starts from TaskFinished, and the first
''' failure skips all the tasks still waiting.
''' </summary>
Public Class clsTaskList

    Public Delegate Sub TaskStatusEventHandler(Task As clsTask, Status As String)
    Public Shared Event TaskStatus As TaskStatusEventHandler
    Private Shared m_Executor As iExecutorInterface
    Private Shared m_Running As Boolean
    Private Shared m_RunningTask As clsTask
    ''' <summary>
    ''' Keyed by TaskID and kept in the order the tasks were added. AddTask, TaskFinished and the
    ''' timer run on different threads, so the queue and m_Running change only under its lock.
    ''' </summary>
    Private Shared m_TasksToRun As New Specialized.OrderedDictionary
    Private Shared StartTime As DateTime
    Private Shared WithEvents Timer1 As New Timers.Timer


    Public Shared ReadOnly Property TasksWaiting As Specialized.OrderedDictionary
        Get
            Return m_TasksToRun
        End Get
    End Property


    Public Shared Sub AddTask(Task As clsTask)

        ' Add the task to the end of the queue

        Try
            Dim StartRun As Boolean
            SyncLock m_TasksToRun
                ' A TaskID that is already queued is not added twice.
                If Not m_TasksToRun.Contains(Task.TaskID) Then m_TasksToRun.Add(Task.TaskID, Task)
                Debug.Print($"Task {Task.TaskDescription} added. {m_TasksToRun.Count} tasks.")
                ' Set before RunTask so that a second AddTask made during startup does not start a
                ' parallel run.
                StartRun = Not m_Running
                m_Running = True
            End SyncLock

            ' If we're not running a task then do run it (otherwise TaskFinished will call RunTask).
            ' RunTask raises TaskStatus, which waits for the UI thread, so it runs outside the lock.
            If StartRun Then
                Debug.Print("Run")
                RunTask()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub


    Private Shared Sub ListSkippedTasks()
        Try
            For Each T As clsTask In m_TasksToRun.Values
                clsLogger.Log($"Task ""{T.TaskDescription}"" did not run because a previous task failed.", True)
            Next
            If m_TasksToRun.Count > 0 Then clsLogger.Log(String.Empty, False)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Reached through the executor's TaskFinished event. Detaching first means a later event from
    ''' this executor does not call back again.
    ''' </summary>
    Private Shared Sub TaskFinished(TaskID As Guid, Result As Integer)

        Try
            ' Set the currently running task as available for another run
            Dim Task = m_RunningTask
            RemoveHandler m_Executor.TaskFinished, AddressOf TaskFinished
            Debug.Print($"{Task.TaskDescription} finished")

            ' Check for failure and report it
            If Result Then
                clsLogger.Log($"Task ""{Task.TaskDescription}"" FAILED: {m_Executor.ErrorDescription}{vbCrLf}", True)
                SyncLock m_TasksToRun
                    m_TasksToRun.Remove(Task.TaskID)
                End SyncLock
                ' The skipped tasks are listed, the queue is cleared and the running flag is reset
                ' 500 ms later on the timer thread, after the Failed status has been raised.
                Timer1.Interval = 500
                Timer1.Start()
                RaiseEvent TaskStatus(Task, "Failed")
            Else
                Dim Elapsed = Now - StartTime
                clsLogger.Log($"Task ""{Task.TaskDescription}"" took {clsCommon.FormatElapsed(Elapsed)}{vbCrLf}", True)
                ' Remove the task we just finished
                Dim RunNext As Boolean
                SyncLock m_TasksToRun
                    m_TasksToRun.Remove(m_RunningTask.TaskID)
                    RunNext = m_TasksToRun.Count > 0
                    m_Running = RunNext
                End SyncLock
                If RunNext Then
                    RunTask()
                Else
                    ' A Nothing status tells listeners that the queue has emptied.
                    RaiseEvent TaskStatus(m_RunningTask, Nothing)
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The timer stops itself so it fires only once per failure.
    ''' </summary>
    Private Shared Sub Timer1_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        Timer1.Stop()
        SyncLock m_TasksToRun
            ListSkippedTasks()
            m_TasksToRun.Clear()
            m_Running = False
        End SyncLock
    End Sub


    ''' <summary>
    ''' Precondition: the queue is not empty. As an Async Sub it cannot be awaited, so completion is
    ''' reported only through the TaskFinished event.
    ''' </summary>
    Private Async Shared Sub RunTask()

        Try
            ' Move the task from the queue to the running queue
            Dim Task As clsTask
            SyncLock m_TasksToRun
                Task = m_TasksToRun(0)
            End SyncLock
            RaiseEvent TaskStatus(Task, "is running.")
            m_RunningTask = Task
            m_Executor = clsCommon.GetExecutor(Task.TaskType)
            AddHandler m_Executor.TaskFinished, AddressOf TaskFinished
            With m_Executor
                .TaskData = Task.TaskData
                .TaskSubData = Task.TaskSubData
                .TaskDescription = Task.TaskDescription
            End With
            Debug.Print($"Task {Task.TaskDescription} about to start")
            Debug.Print($"# of TasksToRun = {m_TasksToRun.Count}")
            clsLogger.Log($"Running task ""{Task.TaskDescription}"".", True)

            StartTime = Now
            ' The executor takes care to run itself asynchronously for most cases
            Await Threading.Tasks.Task.Run(Sub() m_Executor.RunTask())

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
