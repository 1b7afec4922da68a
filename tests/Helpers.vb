<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Temporary folders, today's log of the program and waiting for the task queue.
''' </summary>
Module Helpers
    Function NewFolder() As String
        Dim Folder = Path.Combine(Path.GetTempPath, "DvdpTests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>
    ''' Starts the program's log in a new folder and returns the path of today's log file.
    ''' </summary>
    Function StartLog() As String
        Dim Folder = NewFolder()
        clsLogger.InitLog(Folder)
        Return Path.Combine(Folder, $"DvdpScheduler3_{Now:yyyyMMdd}.log")
    End Function

    Function ReadLog(LogFile As String) As String
        Using Reader As New StreamReader(New FileStream(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return Reader.ReadToEnd
        End Using
    End Function

    ''' <summary>
    ''' Waits up to 20 seconds for the condition; False when it never held.
    ''' </summary>
    Function WaitFor(Condition As Func(Of Boolean)) As Boolean
        Dim Deadline = Now.AddSeconds(20)
        Do Until Condition()
            If Now > Deadline Then Return False
            Threading.Thread.Sleep(50)
        Loop
        Return True
    End Function

    Function NewTask(TaskType As clsCommon.eTaskType, Description As String, Optional Data As String = "", Optional SubData As String = "") As clsTask
        Return New clsTask(TaskType) With {.TaskDescription = Description, .TaskData = Data, .TaskSubData = SubData}
    End Function

    ''' <summary>
    ''' Queues the tasks as "Run now" does and waits until the queue is empty and the log holds the
    ''' expected text; returns the log.
    ''' </summary>
    Function RunTasks(LogFile As String, Expected As String, ParamArray Tasks() As clsTask) As String
        For Each Task In Tasks
            clsTaskList.AddTask(Task)
        Next
        WaitFor(Function() clsTaskList.TasksWaiting.Count = 0 AndAlso ReadLog(LogFile).Contains(Expected))
        ' After a failure the queue clears itself 500 ms later: a run must not start before that.
        If ReadLog(LogFile).Contains("FAILED") Then Threading.Thread.Sleep(700)
        Return ReadLog(LogFile)
    End Function

    ''' <summary>
    ''' Starts a stand-in from stubs/ out of the tests' folder and waits until it prints that it
    ''' listens; what it prints goes to Output.
    ''' </summary>
    Function StartStandIn(Exe As String, Arguments As String, Output As Text.StringBuilder) As Process
        Dim StandIn = Process.Start(New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Exe), Arguments) With
            {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler StandIn.OutputDataReceived, Sub(sender, e)
                                                   SyncLock Output
                                                       Output.AppendLine(e.Data)
                                                   End SyncLock
                                               End Sub
        StandIn.BeginOutputReadLine()
        WaitFor(Function() Printed(Output, "listens on"))
        Return StandIn
    End Function

    Function Printed(Output As Text.StringBuilder, Text As String) As Boolean
        SyncLock Output
            Return Output.ToString.Contains(Text)
        End SyncLock
    End Function

    Function FreePort() As Integer
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
    End Function
End Module
