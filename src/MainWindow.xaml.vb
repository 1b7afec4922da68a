' Main window of an event scheduler. It lists the stored events and switches between that list, an
' event editor and a task editor; SelectView keeps one of the three visible and sets which add and
' exit menu items are enabled. When an editor closes, control passes back up from the task editor
' to the event editor and then to the list; the event dictionary is then updated, the list rebuilt
' and the configuration saved. Loading sets up logging, settings, the data folder and the
' dictionary before it hooks the status events and starts the scheduler. Closing either backs out
' of an open editor, minimizes the window, or really exits when m_OkToClose or Shift is set.
Imports System.ComponentModel, System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports DvdpScheduler3.clsCommon
Imports DvdpScheduler3.clsEvent
Imports DvdpScheduler3.clsTask
Imports Microsoft.Win32


Partial Public Class MainWindow

    Private Structure EventTag
        Dim ID As Guid
        Dim NewDate As Date
    End Structure

    ''' <summary>
    ''' Signature matching TaskStatus, so that TaskStatus can re-invoke itself through the
    ''' dispatcher.
    ''' </summary>
    Private Delegate Sub TaskStatusDelegate(Task As clsTask, Status As String)
    ''' <summary>
    ''' Set in Loaded; closing saves the configuration only when it is not Nothing, so if loading
    ''' failed before this was assigned, the save is skipped.
    ''' </summary>
    Private m_DataPath As String
    ''' <summary>
    ''' Set only by the two exit menu items; without it, and without Shift held, MainWindow_Closing
    ''' minimizes the window instead of closing it.
    ''' </summary>
    Private m_OkToClose As Boolean
    ''' <summary>
    ''' When true at load, the window starts minimized and the flag is cleared so that it acts only
    ''' once.
    ''' </summary>
    Private m_ProfilerWasStarted As Boolean

    ''' <summary>
    ''' 200 ms delay between a Run click and the start of the event.
    ''' </summary>
    Private m_timerInterval As New TimeSpan(0, 0, 0, 0, 200)

    ''' <summary>
    ''' Used as a one-shot delay; the tick handler stops it before doing anything else.
    ''' </summary>
    Private WithEvents timer As New System.Windows.Threading.DispatcherTimer

    Private Sub cmnuDelete_Click(sender As Object, e As RoutedEventArgs) Handles cmnuDelete.Click
        Try
            ' The list position is used as the dictionary position, which holds because ListEvents
            ' adds the rows in dictionary index order.
            RemoveDictEntry(GetDictKey(lstEvents.SelectedIndex))
            ListEvents()
            ' Saved after the rebuild so that the deletion survives a restart.
            clsClosing.SaveConfiguration()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuEdit_Click(sender As Object, e As RoutedEventArgs) Handles cmnuEdit.Click
        Try
            If lstEvents.SelectedIndex >= 0 Then
                SelectView(EventEditor)
                ' The Tag is the clsEvent that ListEvents attached to the row.
                Dim objEvent As clsEvent = CType(CType(lstEvents.SelectedItem, Controls.ListBoxItem).Tag, clsEvent)
                EventEditor.EditEvent(objEvent)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuExit_Click(sender As Object, e As RoutedEventArgs) Handles cmnuExit.Click
        ' The flag must be set before Close so that MainWindow_Closing exits instead of
        ' minimizing.
        m_OkToClose = True
        Me.Close()
    End Sub


    ''' <summary>
    ''' The run is deferred to the timer rather than done here. RunEvent reads
    ''' lstEvents.SelectedItem again when the tick fires, so the event that runs is the one selected
    ''' at that moment, not at the click.
    ''' </summary>
    Private Sub cmnuRun_Click(sender As Object, e As RoutedEventArgs) Handles cmnuRun.Click
        Try
            If lstEvents.SelectedIndex >= 0 Then
                ' The context menu is closed before the run is scheduled, so it is not left open
                ' while the tasks are queued.
                ctxMenu.IsOpen = False
                timer.Interval = m_timerInterval
                ' A Tag of Nothing selects the RunEvent branch in timer_Tick.
                timer.Tag = Nothing
                timer.Start()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuShowLog_Click(sender As Object, e As RoutedEventArgs) Handles cmnuShowLog.Click
        ' Reuses the main menu handler, which also resets the status bar.
        mnuShowLog_Click(mnuShowLog, Nothing)
    End Sub

    Private Sub cmnuShowMain_Click(sender As Object, e As RoutedEventArgs) Handles cmnuShowMain.Click
        Me.WindowState = WindowState.Normal
    End Sub

    Private Sub DeleteAfterRunOnce(objevent As clsEvent)
        Try
            ' Only events with RepeatType Once are removed; repeating and on-demand events stay in
            ' the dictionary.
            If objevent.RepeatType = clsCommon.eRepeatType.Once Then
                clsCommon.RemoveDictEntry(objevent.ID)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing argument means the edit was abandoned, and MainWindow_Closing uses it that way.
    ''' Otherwise the event replaces the entry with the same ID, or is added when the ID is new. The
    ''' list is rebuilt and saved in both cases.
    ''' </summary>
    Private Sub EventEditor_EventEditorClosed(objEvent As clsEvent) Handles EventEditor.EventEditorClosed
        Try
            SelectView(lstEvents)
            If Not objEvent Is Nothing Then
                If DictContainsKey(objEvent.ID) Then
                    SetDictEntry(objEvent)
                Else
                    AddDictEntry(objEvent)
                End If
            End If
            ListEvents()
            clsClosing.SaveConfiguration()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub EventEditor_SelectTaskEditor(Task As clsTask) Handles EventEditor.SelectTaskEditor
        Try
            SelectView(Me.TaskEditor)
            If Not Task Is Nothing Then Me.TaskEditor.EditTask(Task)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the description shown beside the event name. On-demand events show no next time.
    ''' Repeating events show the occurrence count followed by the enum member name with an "s"
    ''' appended. Any event with 3 tasks ends with " - 3 tasks.".
    ''' </summary>
    Private Function FormatEventLine(objEvent As clsEvent) As String
        Dim returnString As New Text.StringBuilder
        Try
            With objEvent
                returnString.Append(" runs ")
                If objEvent.RepeatType = clsCommon.eRepeatType.OnDemand Then
                    returnString.Append("on demand")
                Else
                    If objEvent.RepeatType = clsCommon.eRepeatType.Once Then
                        returnString.Append("once")
                    Else
                        returnString.Append("every ")
                        returnString.Append(objEvent.RepeatOccurence)
                        returnString.Append(" ")
                        returnString.Append(objEvent.RepeatType.ToString)
                        returnString.Append("s")
                    End If
                    ' Only Once and repeating events reach this point, so only timed events show a
                    ' next time and date.
                    returnString.Append(", next at ")
                    returnString.Append(.EventTime.ToShortTimeString)
                    returnString.Append(" on ")
                    returnString.Append(.NextEventDate.ToShortDateString)
                End If

                Select Case objEvent.Tasks.Count
                    Case 0
                        returnString.Append(" - NO tasks!")
                    Case 1
                        returnString.Append(" - 1 task.")
                    Case Else
                        returnString.Append(String.Format(" - {0} tasks.", objEvent.Tasks.Count))
                End Select
            End With
        Catch ex As Exception
            ' On an error, the text built so far is still returned.
            clsError.ShowError(ex)
        End Try
        Return returnString.ToString
    End Function

    ''' <summary>
    ''' Works in two passes. The first measures every event name to find the widest one. The second
    ''' builds each row with its name cell's MinWidth set to that width plus 5, so the descriptions
    ''' line up in a column.
    ''' </summary>
    Private Sub ListEvents()
        Try
            Dim MaxWidth As Double = 0
            Dim objTB As System.Windows.Controls.TextBlock

            lstEvents.Items.Clear()
            For index = 0 To NumDictEntries() - 1
                Dim objEvent = GetDictValue(index)
                objTB = New System.Windows.Controls.TextBlock
                objTB.Text = objEvent.EventName

                ' Measure with unbounded space followed by Arrange gives the TextBlock an
                ' ActualWidth without adding it to the visual tree.
                objTB.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                objTB.Arrange(New Rect(objTB.DesiredSize))

                If objTB.ActualWidth > MaxWidth Then MaxWidth = objTB.ActualWidth
            Next

            For index = 0 To NumDictEntries() - 1
                Dim objEvent = GetDictValue(index)
                Dim objItem = New System.Windows.Controls.ListBoxItem
                Dim objPanel = New StackPanel
                objPanel.Orientation = Orientation.Horizontal
                Dim objTB1 = New System.Windows.Controls.TextBlock
                objTB1.Text = objEvent.EventName
                objTB1.MinWidth = MaxWidth + 5
                ' Timed events whose next date is before today are shown pink. Only the date part
                ' is compared, so an event due earlier today is not marked.
                If objEvent.RepeatType <> clsCommon.eRepeatType.OnDemand AndAlso objEvent.NextEventDate < Now.Date Then
                    objTB1.Background = Brushes.LightPink
                Else
                    objTB1.Background = Brushes.AntiqueWhite
                End If

                Dim objTB2 = New System.Windows.Controls.TextBlock
                objTB2.Text = FormatEventLine(objEvent)

                objPanel.Children.Add(objTB1)
                objPanel.Children.Add(objTB2)
                objItem.Content = objPanel
                ' Edit and Run read the event back from this Tag.
                objItem.Tag = objEvent
                lstEvents.Items.Add(objItem)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstEvents_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lstEvents.MouseDoubleClick
        Try
            If lstEvents.SelectedIndex >= 0 Then cmnuEdit_Click(cmnuEdit, Nothing)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+Up and Ctrl+Down reorder events. MoveUp and MoveDown return True when the item actually
    ''' moved, and the index follows it. For example, with row 2 selected, a successful Ctrl+Up
    ''' gives index 1.
    ''' </summary>
    Private Sub lstEvents_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles lstEvents.PreviewKeyUp
        Try
            If My.Computer.Keyboard.CtrlKeyDown Then
                Dim index As Integer = lstEvents.SelectedIndex
                Debug.Print(String.Format("CurrentIndex is {0}", index))
                If e.Key = Key.Up Then
                    If clsCommon.MoveUp(lstEvents.SelectedIndex) Then index = index - 1
                    ListEvents()
                ElseIf e.Key = Key.Down Then
                    If clsCommon.MoveDown(lstEvents.SelectedIndex) Then index = index + 1
                    ListEvents()
                End If

                ' ListEvents cleared the items, so the selection has to be restored here; after a
                ' failed move it returns to the same row.
                lstEvents.SelectedIndex = index
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstEvents_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstEvents.SelectionChanged
        Try
            ' Run, Edit and Delete all act on the selected row, so they are enabled only while a
            ' row is selected.
            If lstEvents.SelectedIndex >= 0 Then
                cmnuRun.IsEnabled = True
                cmnuEdit.IsEnabled = True
                cmnuDelete.IsEnabled = True
            Else
                cmnuRun.IsEnabled = False
                cmnuEdit.IsEnabled = False
                cmnuDelete.IsEnabled = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order. An open editor is closed as if cancelled and the window stays
    ''' open. An explicit exit, or Shift held, stops scheduling and saves. Any other close only
    ''' minimizes the window.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            If Me.EventEditor.Visibility = Visibility.Visible Then
                EventEditor_EventEditorClosed(Nothing)
                e.Cancel = True
            ElseIf TaskEditor.Visibility = Visibility.Visible Then
                TaskEditor_TaskEditorClosed(Nothing)
                e.Cancel = True
            ElseIf m_OkToClose OrElse My.Computer.Keyboard.ShiftKeyDown Then
                ' Save current configuration
                Debug.Print(String.Format("TasksWaiting on closing = {0}", clsTaskList.TasksWaiting.Count))
                ' When the count is above one, the user must confirm with OK. OK saves and then
                ' stops the scheduler; Cancel keeps the window open. The branch without a prompt
                ' stops the scheduler before saving.
                If clsTaskList.TasksWaiting.Count > 1 Then
                    If MessageBox.Show("An event is running." & vbCrLf &
                                "Exiting now will stop execution" & vbCrLf &
                                "after the current task has finished.",
                                "DvdpScheduler", MessageBoxButton.OKCancel) = MessageBoxResult.OK Then
                        If Not m_DataPath Is Nothing Then
                            Call clsClosing.SaveConfiguration()
                        End If
                        clsScheduler.StopScheduling()
                        clsLogger.Log("DvdScheduler aborting event and closing.", True)
                        clsSettings.Save()
                    Else
                        e.Cancel = True
                    End If
                Else
                    clsScheduler.StopScheduling()
                    If Not m_DataPath Is Nothing Then
                        Call clsClosing.SaveConfiguration()
                    End If
                    clsLogger.Log($"DvdpScheduler closing.{vbCrLf}", True)
                    clsSettings.Save()
                End If
            Else
                ' Minimizing to systray?
                Me.WindowState = WindowState.Minimized
                ' The balloon shows for 5000 ms, and only when minimizing to the tray is enabled.
                If clsSettings.MinimizeToSystray Then myNotifyIcon.ShowCustomBalloon(New ucMessage, PopupAnimation.Slide, 5000)
                e.Cancel = True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' Init logging
            clsLogger.InitLog(String.Concat(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "/PellaRa/DvdpScheduler3"))
            ' Settings must be loaded before the menu check states below are read from them.
            clsSettings.Load()
            EventEditor.Visibility = Visibility.Collapsed
            TaskEditor.Visibility = Visibility.Collapsed
            mnuAutoStart.IsChecked = clsSettings.AutoStart
            mnuMinimize.IsChecked = clsSettings.MinimizeToSystray

            ' The folder is created if missing before Events.json is looked for in it. Without the
            ' file, an empty dictionary is created instead.
            m_DataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "PellaRa\DvdpScheduler3")
            clsClosing.DataPath = m_DataPath
            If Directory.Exists(m_DataPath) = False Then Call Directory.CreateDirectory(m_DataPath)

            ' Load events
            Dim filename As String = Path.Combine(m_DataPath, "Events.json")
            If File.Exists(filename) Then
                clsCommon.BuildDictFromJson(File.ReadAllText(filename))
                ListEvents()
            Else
                clsCommon.CreateDict()
            End If
            ' Called after the dictionary exists in either case.
            clsCommon.Initiate()

            ' Both status sources are hooked before StartScheduling, so that the first task
            ' reports are seen.
            AddHandler clsTaskList.TaskStatus, AddressOf TaskStatus
            AddHandler clsScheduler.TaskStatus, AddressOf TaskStatus
            SelectView(lstEvents)
            If m_ProfilerWasStarted Then
                m_ProfilerWasStarted = False
                WindowState = WindowState.Minimized
            End If
            clsScheduler.StartScheduling()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        Try
            ' Ctrl+E and Ctrl+T act only while the matching menu item is enabled, so the shortcuts
            ' follow the state that SelectView sets.
            If My.Computer.Keyboard.CtrlKeyDown Then
                If e.Key = Key.E AndAlso mnuAddEvent.IsEnabled Then
                    mnuAddEvent_Click(mnuAddEvent, Nothing)
                ElseIf e.Key = Key.T AndAlso mnuAddTask.IsEnabled Then
                    mnuAddTask_Click(mnuAddTask, Nothing)
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        Try
            ' A collapsed list means an editor is open. In that case minimizing is undone and the
            ' user is warned.
            If Me.WindowState = WindowState.Minimized Then
                If lstEvents.Visibility = Visibility.Collapsed Then
                    Me.WindowState = WindowState.Normal
                    MessageBox.Show("Please close Event Editor and Task Editor before minimizing!", "DvdpScheduler", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                ElseIf clsSettings.MinimizeToSystray Then
                    myNotifyIcon.Visibility = Visibility.Visible
                    Me.ShowInTaskbar = False
                End If
            Else
                ' Restoring window
                Me.SizeToContent = SizeToContent.Manual
                Me.SizeToContent = SizeToContent.WidthAndHeight
                myNotifyIcon.Visibility = Visibility.Collapsed
                Me.ShowInTaskbar = True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Try
            Dim objAbout = New winAbout
            objAbout.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAddEvent_Click(sender As Object, e As RoutedEventArgs) Handles mnuAddEvent.Click
        Try
            SelectView(EventEditor)
            EventEditor.AddEvent()
            ' Adding an event makes task adding available and event adding unavailable, the same
            ' as SelectView(EventEditor) sets.
            mnuAddTask.IsEnabled = True
            mnuAddEvent.IsEnabled = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAddTask_Click(sender As Object, e As RoutedEventArgs) Handles mnuAddTask.Click
        Try
            SelectView(TaskEditor)
            TaskEditor.AddTask()
            mnuAddTask.IsEnabled = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAutoStart_Click(sender As Object, e As RoutedEventArgs) Handles mnuAutoStart.Click
        Try
            Dim strName As String
            Dim strRun As String

            ' The value is named after the product name and points to the executable in the
            ' application directory, under the current user's Run key. Clearing the option deletes
            ' the value only if it exists, because RegistryKey.DeleteValue throws when the name is
            ' missing.
            clsSettings.AutoStart = mnuAutoStart.IsChecked
            ' strName contains the value name
            strName = My.Application.Info.ProductName

            ' strRun contains the path to the exe and any arguments
            strRun = String.Concat(My.Application.Info.DirectoryPath, "\", strName, ".exe")

            ' Opened writable, because SetValue and DeleteValue both need write access.
            Dim objReg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)

            If clsSettings.AutoStart Then
                objReg.SetValue(strName, strRun)
            Else
                ' Remove from registry
                If objReg.GetValueNames.Contains(strName) Then
                    objReg.DeleteValue(strName)
                End If
            End If
            objReg.Close()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        m_OkToClose = True
        Me.Close()
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click
        Try
            Dim strFileName As String = My.Application.Info.DirectoryPath & "\DvdpScheduler3.chm"
            ' The help file is opened only if it exists; otherwise nothing happens.
            If File.Exists(strFileName) Then Process.Start(strFileName)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuOpenFolder_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpenFolder.Click
        clsLogger.OpenLogFolder()
    End Sub

    Private Sub mnuShowLog_Click(sender As Object, e As RoutedEventArgs) Handles mnuShowLog.Click
        clsLogger.ShowLog()
        ' Passing Nothing puts the status bar back to "Waiting for next task" and rebuilds the
        ' list.
        Me.TaskStatus(Nothing, Nothing)
    End Sub

    Private Sub mnuTopmost_Click(sender As Object, e As RoutedEventArgs) Handles mnuTopmost.Click
        Me.Topmost = mnuTopmost.IsChecked
    End Sub

    Private Sub myNotifyIcon_TrayMouseDoubleClick(sender As Object, e As RoutedEventArgs) Handles myNotifyIcon.TrayMouseDoubleClick
        Try
            Me.WindowState = WindowState.Normal
            ' Setting Topmost on and then off brings the window to the front without leaving it
            ' topmost.
            If Me.Topmost = False Then
                Me.Topmost = True
                Me.Topmost = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the selection when the timer fires, not when Run was clicked. Each task of the event
    ''' is queued on clsTaskList in list order. If nothing is selected by then, the resulting error
    ''' is caught and shown.
    ''' </summary>
    Private Sub RunEvent()
        Try
            Dim objEvent As clsEvent = CType(CType(lstEvents.SelectedItem, Controls.ListBoxItem).Tag, clsEvent)

            For Each objTask As clsTask In objEvent.Tasks
                clsTaskList.AddTask(objTask)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every view is first collapsed and both add items reset to normal style; then only the
    ''' requested view is shown and its active menu item highlighted. Exit is disabled while an
    ''' editor is open, so the user cannot leave with an unfinished edit. Any other argument leaves
    ''' all three views collapsed.
    ''' </summary>
    Private Sub SelectView(View As Object)
        Try
            Dim ActiveColor = Brushes.Teal
            Dim ActiveFont = FontWeights.Bold

            lstEvents.Visibility = Visibility.Collapsed
            EventEditor.Visibility = Visibility.Collapsed
            TaskEditor.Visibility = Visibility.Collapsed
            mnuAddEvent.FontWeight = FontWeights.Normal
            mnuAddTask.FontWeight = FontWeights.Normal
            mnuAddEvent.Foreground = Brushes.Black
            mnuAddTask.Foreground = Brushes.Black
            If View Is lstEvents Then
                lstEvents.Visibility = Visibility.Visible
                mnuAddEvent.IsEnabled = True
                mnuAddEvent.FontWeight = ActiveFont
                mnuAddEvent.Foreground = ActiveColor
                mnuAddTask.IsEnabled = False
                mnuExit.IsEnabled = True
            ElseIf View Is EventEditor Then
                EventEditor.Visibility = Visibility.Visible
                mnuAddEvent.IsEnabled = False
                mnuAddTask.IsEnabled = True
                mnuAddTask.FontWeight = ActiveFont
                mnuAddTask.Foreground = ActiveColor
                mnuExit.IsEnabled = False
            ElseIf View Is TaskEditor Then
                TaskEditor.Visibility = Visibility.Visible
                mnuAddEvent.IsEnabled = False
                mnuAddTask.IsEnabled = False
                mnuExit.IsEnabled = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing task means the task edit was cancelled, and the event editor is left unchanged.
    ''' </summary>
    Private Sub TaskEditor_TaskEditorClosed(Task As clsTask) Handles TaskEditor.TaskEditorClosed
        Try
            SelectView(EventEditor)
            If Not Task Is Nothing Then EventEditor.AddOrUpdateTask(Task)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Status reports come from clsTaskList and clsScheduler. Dispatcher.Invoke runs this method
    ''' again on the UI thread and blocks the caller until it finishes. "Failed" shows an error and
    ''' restores a minimized window. A missing task or status shows the idle text. Any other status
    ''' is shown with the task description.
    ''' </summary>
    Private Sub TaskStatus(ByVal Task As clsTask, ByVal Status As String)
        Try
            ' If this is a call from clsTask, we probably aren't on the UI thread. If
            ' not, invoke the UI thread to handle the change.
            If Not Me.Dispatcher.CheckAccess Then
                Me.Dispatcher.Invoke(New TaskStatusDelegate(AddressOf TaskStatus), Task, Status)
            Else
                If Status = "Failed" Then
                    txtStatus.Text = String.Format("Task ""{0}"" failed! See log!", Task.TaskDescription)
                    txtStatus.Background = Brushes.Pink
                    If Me.WindowState = WindowState.Minimized Then
                        Me.WindowState = WindowState.Normal
                        ' Flipping Topmost brings the window forward; this is skipped when the
                        ' user has already made it topmost.
                        If mnuTopmost.IsChecked = False Then
                            Me.Topmost = True
                            Me.Topmost = False
                        End If
                    End If
                ElseIf IsNothing(Status) OrElse IsNothing(Task) Then
                    txtStatus.Background = Brushes.LightSkyBlue
                    txtStatus.Text = "Waiting for next task"
                Else
                    txtStatus.Background = Brushes.LightPink
                    txtStatus.Text = String.Format("""{0}"" {1}", Task.TaskDescription, Status)
                End If

                ' The list is rebuilt after every report, so the next dates and overdue colouring
                ' reflect the latest run.
                ListEvents()
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Try
            ' Stopping first makes each Start produce exactly one tick.
            timer.Stop()
            If timer.Tag Is Nothing Then
                RunEvent()
            Else
                Stop
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Public Sub New()
        ' Call contruktor i samband med att fönstret skapas
        InitializeComponent()

        ' Lägg till kod för att initiera nytt objekt efter initializecomponent.
    End Sub


    Private Sub mnuMinimize_Click(sender As Object, e As RoutedEventArgs) Handles mnuMinimize.Click
        clsSettings.MinimizeToSystray = mnuMinimize.IsChecked
    End Sub

    ''' <summary>
    ''' Topmost is cleared while the modal settings dialog is open, so the dialog is not hidden
    ''' behind this window. The previous value is restored afterwards.
    ''' </summary>
    Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuSettings.Click
        Try
            Dim objSettings = New winSettings
            Dim itsTopmost As Boolean

            itsTopmost = Me.Topmost
            Me.Topmost = False
            objSettings.Owner = Me
            objSettings.ShowDialog()
            Me.Topmost = itsTopmost
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
