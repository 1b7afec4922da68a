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
    Private Shared m_TasksToRun As New Dictionary(Of Guid, clsTask)
    Private Shared StartTime As DateTime
    Private Shared WithEvents Timer1 As New Timers.Timer


    Public Shared ReadOnly Property TasksWaiting As Dictionary(Of Guid, clsTask)
        Get
            Return m_TasksToRun
        End Get
    End Property


    Public Shared Sub AddTask(Task As clsTask)

        ' Add the task to the end of the queue

        Try
            ' A TaskID that is already queued is not added twice.
            If Not m_TasksToRun.ContainsKey(Task.TaskID) Then m_TasksToRun.Add(Task.TaskID, Task)
            Bugger.Print($"Task {Task.TaskDescription} added. {m_TasksToRun.Count} tasks.")

            ' If we're not running a task then do run it (otherwise TaskFinished will call RunTask)
            If Not m_Running Then
                ' Set before RunTask so that a second AddTask made during startup does not start a
                ' parallel run.
                m_Running = True
                Bugger.Print("Run")
                RunTask()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub


    Private Shared Sub ListSkippedTasks()
        Try
            For Each T In m_TasksToRun.Values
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
            Bugger.Print($"{Task.TaskDescription} finished")

            ' Check for failure and report it
            If Result Then
                clsLogger.Log($"Task ""{Task.TaskDescription}"" FAILED: {m_Executor.ErrorDescription}{vbCrLf}", True)
                m_TasksToRun.Remove(Task.TaskID)
                ' The skipped tasks are listed and the queue is cleared 500 ms later on the timer
                ' thread, after the Failed status has been raised.
                Timer1.Interval = 500
                Timer1.Start()
                RaiseEvent TaskStatus(Task, "Failed")
                m_Running = False
            Else
                Dim Elapsed = Now - StartTime
                clsLogger.Log($"Task ""{Task.TaskDescription}"" took {clsCommon.FormatElapsed(Elapsed)}{vbCrLf}", True)
                ' Remove the task we just finished
                m_TasksToRun.Remove(m_RunningTask.TaskID)
                If m_TasksToRun.Count > 0 Then
                    RunTask()
                Else
                    ' A Nothing status tells listeners that the queue has emptied.
                    RaiseEvent TaskStatus(m_RunningTask, Nothing)
                    m_Running = False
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
        ListSkippedTasks()
        m_TasksToRun.Clear()
    End Sub


    ''' <summary>
    ''' Precondition: the queue is not empty. As an Async Sub it cannot be awaited, so completion is
    ''' reported only through the TaskFinished event.
    ''' </summary>
    Private Async Shared Sub RunTask()

        Try
            ' Move the task from the queue to the running queue
            Dim Task = m_TasksToRun.Values(0)
            RaiseEvent TaskStatus(Task, "is running.")
            m_RunningTask = Task
            m_Executor = clsCommon.GetExecutor(Task.TaskType)
            AddHandler m_Executor.TaskFinished, AddressOf TaskFinished
            With m_Executor
                .TaskData = Task.TaskData
                .TaskSubData = Task.TaskSubData
                .TaskDescription = Task.TaskDescription
            End With
            Bugger.Print($"Task {Task.TaskDescription} about to start")
            Bugger.Print($"# of TasksToRun = {m_TasksToRun.Count}")
            clsLogger.Log($"Running task ""{Task.TaskDescription}"".", True)

            StartTime = Now
            ' The executor takes care to run itself asynchronously for most cases
            Await Threading.Tasks.Task.Run(Sub() m_Executor.RunTask())

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
