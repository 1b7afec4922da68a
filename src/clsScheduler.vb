' Polls a shared dictionary of scheduled events every two seconds on a background task. When an
' event is due, it makes sure the dvdpro process is running and that clsJolie.Ping reports a
' usable version, then queues the event's tasks. StartScheduling creates the token that the
' Schedule loop checks on each pass, and StopScheduling cancels it. A due event passes from
' CheckWaitingEvents to WaitForDvdProfiler, which subscribes RunEvent to ProfilerStarted and
' raises it. m_EventsLock guards the dictionary between the polling walk and RunEvent removing
' Once events.
Imports System.Threading
Imports System.Windows

Public Class clsScheduler
   Private Shared Event ProfilerStarted(objEvent As clsEvent, EventID As Guid)
   Public Shared Event TaskStatus(Task As clsTask, Status As String)
   Shared m_cts As CancellationTokenSource
   ''' <summary>
   ''' Holds the date on which scheduling began. A day header is logged only after the current date
   ''' moves past it.
   ''' </summary>
   Shared m_DividerDate As Date
   Shared m_token As CancellationToken
   Shared m_EventsLock As New Object

   Public Shared Sub StartScheduling()
      m_cts = New CancellationTokenSource
      m_token = m_cts.Token
      m_DividerDate = Now.Date
      Debug.Print("StartScheduling")
      Schedule()
   End Sub

   Public Shared Sub StopScheduling()
      If Not m_cts Is Nothing Then
         m_cts.Cancel()
      End If
   End Sub

   Private Shared Sub CheckWaitingEvents()
      Try
         If Now.Date > m_DividerDate Then
            m_DividerDate = Now.Date
            clsLogger.Log($"***** {Now.ToString("dddd")} {Now.ToString("d")} *****{vbCrLf}", False)
         End If

         SyncLock m_EventsLock
            Dim TotalEvents As Integer = clsCommon.NumDictEntries() - 1
            ' Walks backwards because RunEvent can run synchronously inside this loop when dvdpro is
            ' already up. It may remove a Once entry, which leaves the lower indices unchanged. A
            ' RunEvent on another thread, after DVD Profiler started, waits until the walk is done.
            For idx As Integer = TotalEvents To 0 Step -1
               Dim Item As clsEvent = clsCommon.GetDictValue(idx)
               Dim Key As Guid = clsCommon.GetDictKey(idx)

               ' A date missed while the program was not running fires on the next run. Year 1 marks a
               ' Once event that has already fired.
               If Item.NextEventDate <= Now.Date AndAlso Item.NextEventDate > Date.MinValue AndAlso Item.RepeatType <> clsCommon.eRepeatType.OnDemand Then
                  If Item.EventTime <= TimeOfDay Then
                     ' NextEventDate is advanced before the wait starts, so the next two-second
                     ' pass no longer treats this event as due, even while the dvdpro process is
                     ' still starting.
                     Item.NextEventDate = GetNextEventDate(Item)
                     Item.LastTimeRun = Now.ToString("G")
                     ' WaitForDvdProfiler is an Async Sub. If it has to start the process, it
                     ' returns at its first Await and the walk continues without it. Otherwise it
                     ' runs straight through to RunEvent on this thread.
                     WaitForDvdProfiler(Item, Key)
                  End If
               End If
            Next
         End SyncLock
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Shared Function GetNextEventDate(objEvent As clsEvent) As Date
      Dim NextDate As Date = Date.MinValue

      Try
         Select Case objEvent.RepeatType
            Case clsCommon.eRepeatType.Once
               ' Year 1 is never due, so the event cannot fire again.
               NextDate = Date.MinValue
            ' The new date counts from today, not from the old NextEventDate, so a missed event
            ' resumes relative to now. For example, Week with RepeatOccurence 2 gives today plus
            ' 14 days.
            Case clsCommon.eRepeatType.Day
               NextDate = DateAdd(DateInterval.Day, objEvent.RepeatOccurence, Now.Date)
            Case clsCommon.eRepeatType.Week
               NextDate = DateAdd(DateInterval.Day, 7 * objEvent.RepeatOccurence, Now.Date)
            Case clsCommon.eRepeatType.Month
               NextDate = DateAdd(DateInterval.Month, objEvent.RepeatOccurence, Now.Date)
            Case clsCommon.eRepeatType.OnDemand
               NextDate = Date.MinValue
            Case Else
               Throw New Exception($"Unexpected repeattype {objEvent.RepeatType}")
         End Select
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try

      ' For an unknown type the error is reported and Date.MinValue is returned, so the event is
      ' treated like a fired Once event and never becomes due again.
      Return NextDate
   End Function

   Private Shared Sub RunEvent(objEvent As clsEvent, EventID As Guid)
      Try
         ' Removing the handler first stops subscriptions from piling up, because
         ' WaitForDvdProfiler adds one before each raise. With two handlers attached, every
         ' handler would queue the tasks.
         RemoveHandler ProfilerStarted, AddressOf RunEvent

         For Each objTask In objEvent.Tasks
            clsTaskList.AddTask(objTask)
            AutoIt.AutoItX.Sleep(200)
         Next

         ' If not "Run each xxx" remove from dict
         If objEvent.RepeatType = clsCommon.eRepeatType.Once Then
            ' SyncLock is reentrant. When this runs synchronously inside the walk in
            ' CheckWaitingEvents, the thread already holds m_EventsLock and re-enters it without
            ' blocking.
            SyncLock m_EventsLock
               clsCommon.RemoveDictEntry(EventID)
            End SyncLock
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Shared Async Sub Schedule()
      Try
         Await Task.Run(
         Sub()
            While True
               ' Cancellation surfaces as OperationCanceledException, which ends the loop and is
               ' caught below. Thread.Sleep blocks a pool thread, not the caller.
               m_token.ThrowIfCancellationRequested()
               CheckWaitingEvents()
               Thread.Sleep(2000)
            End While
         End Sub)
      Catch ex As OperationCanceledException
         Debug.Print("Scheduler aborted")
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Shared Async Sub WaitForDvdProfiler(objEvent As clsEvent, EventID As Guid)
      Try
         Dim Processes() As Process

         Processes = Process.GetProcessesByName("dvdpro")

         ' Do we start DVD Profiler
         Dim objTask = New clsTask(clsCommon.eTaskType.Undefined)
         If Processes.Count = 0 Then
            Debug.Print("Starting DVD Profiler")
            RaiseEvent TaskStatus(objTask, "Waiting for DVD Profiler to start")
            clsLogger.Log($"Starting DVD Profiler.{vbCrLf}")

            ' AppPath is read from the per-user registry and dvdpro.exe is appended directly, so
            ' the stored path must end with a separator.
            Process.Start(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Invelos Software\DVD Profiler").GetValue("AppPath") & "dvdpro.exe")

            Await Task.Run(
            Sub()
               Do
                  Debug.Print($"{Now}: Waiting for dvdpro")
                  Processes = Process.GetProcessesByName("dvdpro")
                  System.Threading.Thread.Sleep(2000)
               Loop Until Processes.Count > 0

               Debug.Print("dvdpro found. Waiting for HTTPJolie.")

               ' After the process appears, this also waits until a window of class TfrmMain is
               ' active, and only then does the version check run.
               AutoIt.AutoItX.WinWaitActive("[CLASS:TfrmMain]")
            End Sub)
         End If

         ' Check HTTPJolie first
         Debug.Print("Checking HTTPJolie")

         Dim JolVer As Version = clsJolie.Ping
         Dim ErrorText As String = String.Empty
         ' A version of 0.0 from Ping means no contact. Any version below 1.75 is rejected as
         ' well.
         If JolVer = New Version(0, 0) Then
            Debug.Print("No contact with HTTPJolie")
            ErrorText = "No contact with HTTPJolie!"
         ElseIf JolVer < New Version(1, 75) Then
            Debug.Print("HTTPJolie OK")
            ErrorText = $"HTTPJolie is version {JolVer}. This program needs version 1.75 or later!"
         End If

         ' Returning here leaves NextEventDate already advanced by CheckWaitingEvents, so the
         ' event is not retried before its next date.
         If ErrorText <> String.Empty Then
            clsLogger.Log(ErrorText)
            MessageBox.Show(ErrorText, "DvdpScheduler", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
         End If

         AddHandler ProfilerStarted, AddressOf RunEvent
         RaiseEvent ProfilerStarted(objEvent, EventID)
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

End Class
