''' <summary>
''' The scheduler's polling, as MainWindow starts it at load and stops it at close.
''' </summary>
Public Class SchedulerTests
    ''' <summary>
    ''' Setting the private shared m_DividerDate to Date.MinValue makes the next poll see a new day
    ''' and write a divider line.
    ''' </summary>
    Private Shared Sub PretendTheDateChanged()
        GetType(clsScheduler).GetField("m_DividerDate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Date.MinValue)
    End Sub

    Private Shared Function Dividers(LogFile As String) As Integer
        ' Counts the log lines that start with five asterisks.
        Return ReadLog(LogFile).Split({vbCrLf}, StringSplitOptions.None).Count(Function(Line) Line.StartsWith("*****"))
    End Function

    <Fact>
    Sub PollingMarksANewDayUntilStopped()
        Dim LogFile = StartLog()
        clsCommon.CreateDict()
        clsScheduler.StartScheduling()
        PretendTheDateChanged()
        Assert.True(WaitFor(Function() Dividers(LogFile) = 1))

        clsScheduler.StopScheduling()
        ' The waits let a poll that is already under way finish before the reset, then leave time
        ' in which a still-running poller would add a second divider.
        Threading.Thread.Sleep(2500)
        PretendTheDateChanged()
        Threading.Thread.Sleep(2500)

        Assert.Equal(1, Dividers(LogFile))
    End Sub
End Class
