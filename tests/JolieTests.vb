Imports DvdpScheduler3.clsCommon

''' <summary>
''' The task kinds that talk to HTTPJolie, run through the task queue as "Run now" does, against
''' the DVD Profiler stand-in (stubs/dvdpro) on a port of the test's.
''' </summary>
Public Class JolieTests
    Implements IDisposable
    ''' <summary>
    ''' Process started from dvdpro.exe for this test; some tests end it themselves, so Dispose
    ''' checks before killing it.
    ''' </summary>
    Private ReadOnly StandIn As Process
    Private ReadOnly Output As New Text.StringBuilder
    ''' <summary>
    ''' Field initializers run before the body of Sub New, so each instance gets its own log folder
    ''' and today's log file before the process starts.
    ''' </summary>
    Private ReadOnly LogFile As String = StartLog()
    Private ReadOnly Folder As String = NewFolder()

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test gets its own port, process, log and
    ''' folder.
    ''' </summary>
    Sub New()
        clsSettings.IpAddress = "127.0.0.1"
        ' clsSettings is shared, so the tasks and clsJolie connect to this loopback address and
        ' port; FreePort releases the port just before the process binds it.
        clsSettings.PortNum = FreePort()
        StandIn = StartStandIn("dvdpro.exe", clsSettings.PortNum.ToString, Output)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill on a process that has already exited throws, and ExitProfiler or StopStandIn may
        ' have ended it already.
        If Not StandIn.HasExited Then StandIn.Kill()
    End Sub

    Private Function Printed(Text As String) As Boolean
        Return Helpers.Printed(Output, Text)
    End Function

    ''' <summary>
    ''' Waiting for the exit means the next Ping or task finds no listener on the port.
    ''' </summary>
    Private Sub StopStandIn()
        StandIn.Kill()
        StandIn.WaitForExit()
    End Sub

    ''' <summary>
    ''' Joins every Title element in document order, for example "Alien,Dune".
    ''' </summary>
    Private Shared Function Titles(FileName As String) As String
        Return String.Join(",", XDocument.Load(FileName).Descendants("Title").Select(Function(T) T.Value))
    End Function

    <Fact>
    Sub ExportWritesTheChosenTitles()
        Dim Flagged = Path.Combine(Folder, "flagged.xml"), Filtered = Path.Combine(Folder, "filtered.xml"), LentOut = Path.Combine(Folder, "lent.xml"), All = Path.Combine(Folder, "all.xml")

        ' Only the last task's "took" line is awaited; the queue runs tasks in order, so the
        ' earlier exports have finished by then.
        RunTasks(LogFile, "Task ""All"" took", NewTask(eTaskType.Export, "Flagged", Flagged, "Flagged"),
                 NewTask(eTaskType.Export, "Filtered", Filtered, "Filtered"), NewTask(eTaskType.Export, "Lent out", LentOut, "Lent out"),
                 NewTask(eTaskType.Export, "All", All, "All"))

        ' Of the five titles, two are flagged, one is lent out, and filtered and all give every
        ' title.
        Assert.Equal("Alien,Dune", Titles(Flagged))
        Assert.Equal("Alien,Blade Runner,Casablanca,Dune,Heat", Titles(Filtered))
        Assert.Equal("Heat", Titles(LentOut))
        Assert.Equal("Alien,Blade Runner,Casablanca,Dune,Heat", Titles(All))
    End Sub

    <Fact>
    Sub UploadReachesTheCatalogueProgram()
        RunTasks(LogFile, "Task ""Upload"" took", NewTask(eTaskType.Upload, "Upload"))

        ' Output is read asynchronously, so the printed line is awaited rather than checked at
        ' once.
        Assert.True(WaitFor(Function() Printed("Uploaded 5 titles to DVD Profiler Online.")))
    End Sub

    <Fact>
    Sub ExitProfilerEndsTheCatalogueProgram()
        RunTasks(LogFile, "Task ""Exit"" took", NewTask(eTaskType.ExitProfiler, "Exit"))

        Assert.True(StandIn.WaitForExit(10000))
    End Sub

    <Fact>
    Sub CommandIsSentUnchanged()
        ' The quotes and the ampersand must reach the process verbatim, as its printed "Request"
        ' line shows.
        Dim Query = "?cmd=""getdata""&item=""customcollections"""

        Dim Log = RunTasks(LogFile, "Task ""Command"" took", NewTask(eTaskType.HTTPJolie, "Command", Query))

        Assert.Contains("Task ""Command"" took", Log)
        Assert.True(WaitFor(Function() Printed($"Request {Query}")))
    End Sub

    <Fact>
    Sub BackupWritesTheCollection()
        RunTasks(LogFile, "Task ""Backup"" took", NewTask(eTaskType.Backup, "Backup", Folder, "collection.bak"))

        Assert.Equal(5, XElement.Load(Path.Combine(Folder, "collection.bak")).Elements("DVD").Count)
    End Sub

    <Fact>
    Sub CommandFileIsCarriedOut()
        Dim CommandFile = Path.Combine(Folder, "commands.txt"), Target = Path.Combine(Folder, "owned.xml")
        ' Lines end in CRLF and the target path is quoted; with the Owned collection type, the
        ' filtered export holds two titles.
        File.WriteAllText(CommandFile, $"CollectionType ""Owned""{vbCrLf}ExportXMLFiltered ""{Target}""{vbCrLf}")

        RunTasks(LogFile, "Task ""Commands"" took", NewTask(eTaskType.CommandFile, "Commands", CommandFile))

        Assert.Equal("Alien,Blade Runner", Titles(Target))
    End Sub

    <Fact>
    Sub PingGivesThePluginVersionOrZero()
        ' While the process listens, Ping returns the plugin version; once it is gone, Ping
        ' returns 0.0.
        Assert.Equal(New Version(1, 80), clsJolie.Ping)
        StopStandIn()
        Assert.Equal(New Version(0, 0), clsJolie.Ping)
    End Sub

    <Fact>
    Sub ExportFailuresAreLogged()
        Dim Missing = Path.Combine(Folder, "missing")

        ' The folder is never created, so the export fails before writing anything.
        Dim Log = RunTasks(LogFile, "Task ""Nowhere"" FAILED", NewTask(eTaskType.Export, "Nowhere", Path.Combine(Missing, "x.xml"), "Owned"))
        Assert.Contains($"Task ""Nowhere"" FAILED: Directory {Missing} does not exist.", Log)

        ' The second run can start because RunTasks waits out the queue's clearing after the first
        ' failure.
        Log = RunTasks(LogFile, "Task ""Borrowed"" FAILED", NewTask(eTaskType.Export, "Borrowed", Path.Combine(Folder, "borrowed.xml"), "Borrowed"))
        Assert.Contains("Task ""Borrowed"" FAILED: Empty export", Log)
    End Sub

    <Fact>
    Sub PluginFailuresAreLoggedWithTheirText()
        Dim CommandFile = Path.Combine(Folder, "bad.txt")
        File.WriteAllText(CommandFile, "FormatCollection Now")

        Dim Log = RunTasks(LogFile, "Task ""Bad"" FAILED", NewTask(eTaskType.CommandFile, "Bad", CommandFile))
        ' The text after "FAILED:" is the process's own error text for the unknown command line.
        Assert.Contains("Task ""Bad"" FAILED: Unknown line FormatCollection Now", Log)

        StopStandIn()
        ' With the listener gone, the failure names the address and port that were tried.
        Log = RunTasks(LogFile, "Task ""Upload"" FAILED", NewTask(eTaskType.Upload, "Upload"))
        Assert.Contains($"Task ""Upload"" FAILED: No contact with HTTPJolie at 127.0.0.1:{clsSettings.PortNum}", Log)
    End Sub
End Class
