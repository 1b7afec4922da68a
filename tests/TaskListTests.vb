Imports DvdpScheduler3.clsCommon

''' <summary>
''' The task queue, fed as "Run now" and the scheduler feed it.
''' </summary>
Public Class TaskListTests

    <Fact>
    Sub TasksRunInOrderAndAreLogged()
        Dim LogFile = StartLog()
        Dim Folder = NewFolder()
        Dim Script = Path.Combine(Folder, "record.sh")
        File.WriteAllText(Script, $"#!/bin/sh{vbLf}echo ""$@"" > ""{Folder}/args.txt""{vbLf}")
        Process.Start("chmod", $"+x ""{Script}""").WaitForExit()

        Dim Log = RunTasks(LogFile, "Task ""Run script"" took",
                           NewTask(eTaskType.Sleep, "Nap", "1"), NewTask(eTaskType.Executable, "Run script", Script, "one two"))

        Dim Order = {"Running task ""Nap"".", "Task ""Nap"" took 00:00:01", "Running task ""Run script"".", "Task ""Run script"" took"}.
            Select(Function(Line) Log.IndexOf(Line)).ToList
        Assert.DoesNotContain(-1, Order)
        Assert.Equal(Order.OrderBy(Function(i) i), Order)
        Dim ArgsFile = Path.Combine(Folder, "args.txt")
        Assert.True(WaitFor(Function() File.Exists(ArgsFile) AndAlso File.ReadAllText(ArgsFile).Trim = "one two"))
    End Sub

    <Fact>
    Sub FailedTaskIsLoggedAndTheRestDoNotRun()
        Dim LogFile = StartLog()

        ' The first task keeps the queue busy until all are queued.
        Dim Log = RunTasks(LogFile, "Task ""Later"" did not run because a previous task failed.", NewTask(eTaskType.Sleep, "Nap", "1"),
                           NewTask(eTaskType.Executable, "Missing", "/no/such/program"), NewTask(eTaskType.Sleep, "Later", "0"))

        Assert.Contains("Task ""Missing"" FAILED: File /no/such/program does not exist.", Log)
        Assert.Contains("Task ""Later"" did not run because a previous task failed.", Log)
        Assert.DoesNotContain("Running task ""Later""", Log)
    End Sub

    ''' <summary>
    ''' The scheduler adds an event's tasks 200 ms apart, so a task can arrive while the second
    ''' one runs: it must wait behind the tasks queued before it, and the running task must not
    ''' start again.
    ''' </summary>
    <Fact>
    Sub TaskAddedWhileTheNextRunsWaitsForIt()
        Dim LogFile = StartLog()
        clsTaskList.AddTask(NewTask(eTaskType.Sleep, "First", "1"))
        clsTaskList.AddTask(NewTask(eTaskType.Sleep, "Second", "1"))
        clsTaskList.AddTask(NewTask(eTaskType.Sleep, "Third", "0"))
        Assert.True(WaitFor(Function() ReadLog(LogFile).Contains("Running task ""Second""")))

        Dim Log = RunTasks(LogFile, "Task ""Fourth"" took", NewTask(eTaskType.Sleep, "Fourth", "0"))

        Assert.Equal(1, Log.Split({"Running task ""Second"""}, StringSplitOptions.None).Length - 1)
        Assert.True(Log.IndexOf("Task ""Second"" took") < Log.IndexOf("Running task ""Third"""))
        Assert.True(Log.IndexOf("Task ""Third"" took") < Log.IndexOf("Running task ""Fourth"""))
    End Sub
End Class
