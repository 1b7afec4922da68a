Imports Microsoft.Win32

''' <summary>
''' The settings in the registry (Mono keeps it in files).
''' </summary>
Public Class SettingsTests

    <Fact>
    Sub LoadGivesDefaultsThenWhatWasSaved()
        ' Left open: under Mono, closing a key drops what other open handles of it hold.
        Dim Key = Registry.CurrentUser.CreateSubKey("Software\Solnovia Ixvaza\DvdpScheduler3")
        ' The local address is found through the route to the probe address: this machine.
        Key.SetValue("RouteProbe", "127.0.0.1")
        For Each Name In {"AutoStart", "IpAddress", "PortNum", "MinimizeToSystray"}
            Key.DeleteValue(Name, False)
        Next

        clsSettings.Load()
        Assert.False(clsSettings.AutoStart)
        Assert.Equal("127.0.0.1", clsSettings.IpAddress)
        Assert.Equal(41415, clsSettings.PortNum)
        Assert.True(clsSettings.MinimizeToSystray)

        clsSettings.AutoStart = True
        clsSettings.IpAddress = "127.0.0.2"
        clsSettings.PortNum = 8080
        clsSettings.MinimizeToSystray = False
        clsSettings.Save()
        clsSettings.AutoStart = False
        clsSettings.IpAddress = String.Empty
        clsSettings.PortNum = 0
        clsSettings.MinimizeToSystray = True
        clsSettings.Load()

        Assert.True(clsSettings.AutoStart)
        Assert.Equal("127.0.0.2", clsSettings.IpAddress)
        Assert.Equal(8080, clsSettings.PortNum)
        Assert.False(clsSettings.MinimizeToSystray)
    End Sub
End Class

''' <summary>
''' The log: one file a day, the 7 newest kept.
''' </summary>
Public Class LoggerTests

    <Fact>
    Sub InitLogKeepsTheSevenNewestAndStartsTodaysFile()
        Dim Folder = NewFolder()
        ' Under Mono a file's creation time is the earliest of its times, so older write and access
        ' times make it older.
        For Age = 1 To 9
            Dim OldLog = Path.Combine(Folder, $"DvdpScheduler3_old{Age}.log")
            File.WriteAllText(OldLog, "old")
            File.SetLastWriteTime(OldLog, Now.AddDays(-Age))
            File.SetLastAccessTime(OldLog, Now.AddDays(-Age))
        Next

        clsLogger.InitLog(Folder)
        clsLogger.Log("Plain line", False)
        clsLogger.Log("Stamped line")

        Dim Kept = Directory.GetFiles(Folder, "*old*.log").Select(Function(F) Path.GetFileNameWithoutExtension(F)).OrderBy(Function(F) F)
        Assert.Equal(Enumerable.Range(1, 7).Select(Function(Age) $"DvdpScheduler3_old{Age}"), Kept)
        Dim Lines = File.ReadAllLines(Path.Combine(Folder, $"DvdpScheduler3_{Now:yyyyMMdd}.log"))
        Assert.EndsWith(" DvdpScheduler starting.", Lines(0))
        Assert.Equal("Plain line", Lines(2))
        Assert.Matches("^\S.* Stamped line$", Lines(3))
    End Sub
End Class

''' <summary>
''' The update check, with the version list served by the stand-in in stubs/updates, reached
''' through a proxy on this machine.
''' </summary>
Public Class UpdateTests
    Implements IDisposable
    Private ReadOnly StandIn As Process
    Private ReadOnly OldProxy As Net.IWebProxy = Net.WebRequest.DefaultWebProxy

    Sub New()
        Dim Versions = Path.Combine(NewFolder(), "Versions.txt")
        File.WriteAllText(Versions, $"DvdpScheduler3 3.2.0{vbLf}Other 1.10.0{vbLf}")
        Dim Port = FreePort()
        StandIn = StartStandIn("updates.exe", $"{Port} ""{Versions}""", New Text.StringBuilder)
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Net.WebRequest.DefaultWebProxy = OldProxy
        StandIn.Kill()
    End Sub

    <Fact>
    Sub NewerVersionIsReturned()
        Assert.Equal("1.10.0", clsUpdate.CheckUpdate("Other", "1.9.0"))
    End Sub

    ''' <summary>
    ''' Help > About checks on every opening, so each check must read the list anew.
    ''' </summary>
    <Fact>
    Sub RepeatedChecksStillFindTheNewerVersion()
        For Opening = 1 To 3
            Assert.Equal("3.2.0", clsUpdate.CheckUpdate("DvdpScheduler3", "3.1.7"))
        Next
    End Sub

    <Fact>
    Sub NoNewerVersionGivesEmpty()
        Assert.Equal(String.Empty, clsUpdate.CheckUpdate("DvdpScheduler3", "3.2.0"))
        Assert.Equal(String.Empty, clsUpdate.CheckUpdate("DvdpScheduler3", "3.10.0"))
        Assert.Equal(String.Empty, clsUpdate.CheckUpdate("Unknown", "1.0.0"))
    End Sub
End Class
