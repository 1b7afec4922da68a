' Edits one scheduled event: its name, start date, run time, repeat settings and ordered task
' list. AddEvent or EditEvent loads the working event into m_Event before anything else uses it.
' Task adds, deletes and moves change m_Event.Tasks directly, and DisplayTasks rebuilds the list
' box from that list after each change. Editing a task is handed out through SelectTaskEditor, and
' the result comes back through AddOrUpdateTask. OK raises EventEditorClosed with an event rebuilt
' from the controls, while Cancel raises it with m_OriginalEvent.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DvdpScheduler3.clsCommon.eRepeatType
Imports Xceed.Wpf.Toolkit


Partial Public Class ucEventEditor
    Inherits UserControl
    Public Event EventEditorClosed(objEvent As clsEvent)
    Public Event SelectTaskEditor(Task As clsTask)
    ''' <summary>
    ''' Working event shown by the controls. Its Tasks list is the source for the list box, so list
    ''' box indexes line up with Tasks indexes.
    ''' </summary>
    Private m_Event As New clsEvent
    ''' <summary>
    ''' Set from Copy() by EditEvent and set to Nothing by AddEvent, so cancelling a new event
    ''' reports Nothing.
    ''' </summary>
    Private m_OriginalEvent As New clsEvent

    Public ReadOnly Property EventID() As Guid
        Get
            Return m_Event.ID
        End Get
    End Property

    ''' <summary>
    ''' Used to return the modified event.
    ''' </summary>
    Public ReadOnly Property [Event]() As clsEvent
        Get
            Return m_Event
        End Get
    End Property


    Public Sub AddEvent()
        Try
            m_Event = New clsEvent

            m_OriginalEvent = Nothing
            txtDescription.Text = String.Empty
            DisplayTasks()

            ' Tomorrow with the time cut off: DateAdd moves Now forward one day, and .Date drops
            ' the time of day, leaving midnight.
            DatePic.Value = DateAdd(DateInterval.Day, 1, Now()).Date
            TimePic.Value = Date.MinValue

            m_Event.ID = Guid.NewGuid
            ' A fresh list is needed before AddOrUpdateTask can append to it.
            m_Event.Tasks = New List(Of clsTask)

            ' Day comes from the imported eRepeatType enum. The combo items must stay in enum
            ' order, because BuildEvent casts the index straight back to eRepeatType.
            cboInterval.SelectedIndex = Day

            intRunEvery.Value = 1
            ' A new event has no last run to show.
            brdLastRun.Visibility = Visibility.Collapsed

            txtDescription.Focus()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Matches on TaskID and replaces only the first match in place, so its position is kept;
    ''' anything else is appended. With tasks A, B, C, an edited B with the same ID gives A, B', C,
    ''' while a new ID gives A, B, C, D.
    ''' </summary>
    Public Sub AddOrUpdateTask(Task As clsTask)
        Try
            Dim ThisTaskExists As Boolean = False
            Debug.Print($"Updating task {Task.TaskDescription}: Task ID {Task.TaskID}")
            For I As Integer = 0 To m_Event.Tasks.Count - 1
                Dim tsk As clsTask = m_Event.Tasks(I)

                Debug.Print($"TestTask ID {tsk.TaskID}")

                If Task.TaskID = tsk.TaskID Then
                    ' Replace with the latest edit
                    m_Event.Tasks(I) = Task
                    ThisTaskExists = True
                    Exit For
                End If
            Next

            If ThisTaskExists = False Then m_Event.Tasks.Add(Task)

            DisplayTasks()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The EventEditor is being used to change an existing event.
    ''' </summary>
    Public Sub EditEvent(objEvent As clsEvent)
        Try
            ' m_Event refers to the passed event, so task changes made here are made on the Tasks
            ' list that event holds.
            m_Event = objEvent
            ' Kept for Cancel, which hands this value back.
            m_OriginalEvent = m_Event.Copy()

            DatePic.Value = objEvent.NextEventDate

            TimePic.Value = objEvent.EventTime

            txtDescription.Text = objEvent.EventName

            intRunEvery.Value = objEvent.RepeatOccurence

            ' Enum value used as the combo index, the same ordering rule as in AddEvent.
            cboInterval.SelectedIndex = CInt(objEvent.RepeatType)

            m_Event.ID = objEvent.ID

            DisplayTasks()

            ' Date.MinValue marks an event that has not run; any later value shows the last-run
            ' box.
            If DateTime.Compare(objEvent.LastTimeRun, Date.MinValue) > 0 Then
                brdLastRun.Visibility = Visibility.Visible
                txtLastRun.Text = $"Latest scheduled run was {objEvent.LastTimeRun.ToString("G")}"
            Else
                brdLastRun.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try


    End Sub


    ''' <summary>
    ''' Take a snapshot of the new or changed event.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            m_Event = BuildEvent()

            RaiseEvent EventEditorClosed(m_Event)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Builds a new object instead of changing m_Event, so ID and Tasks are carried over from
    ''' m_Event. LastTimeRun is reset to Date.MinValue. If reading a control throws, the error is
    ''' shown and the object filled so far is still returned.
    ''' </summary>
    Private Function BuildEvent() As clsEvent
        Dim objEvent As New clsEvent

        Try

            ' Update any changes

            objEvent.EventName = txtDescription.Text

            With objEvent
                .EventTime = CDate(TimePic.Value)
                .ID = m_Event.ID
                .NextEventDate = DatePic.Value
                .RepeatOccurence = intRunEvery.Value
                ' Index cast back to the enum; this only works while the combo order matches
                ' eRepeatType.
                .RepeatType = CType(cboInterval.SelectedIndex, clsCommon.eRepeatType)
                .LastTimeRun = Date.MinValue
                .Tasks = m_Event.Tasks
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return objEvent
    End Function


    Private Sub cboInterval_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboInterval.SelectionChanged
        Try
            If (cboInterval.SelectedIndex > -1) Then
                spRunEvery.Visibility = Visibility.Visible
                spRunAt.Visibility = Visibility.Visible
                ' The "runs only" text is shown again only by the OnDemand and Once cases.
                tbRunsOnly.Visibility = Visibility.Collapsed

                ' Both panels are shown first, then these cases hide them: OnDemand hides the
                ' repeat count and the run time, and Once hides only the repeat count.
                Select Case cboInterval.SelectedIndex
                    Case -1, OnDemand
                        spRunEvery.Visibility = Visibility.Collapsed
                        spRunAt.Visibility = Visibility.Collapsed
                        tbRunsOnly.Visibility = Visibility.Visible

                    Case Once
                        spRunEvery.Visibility = Visibility.Collapsed
                        tbRunsOnly.Visibility = Visibility.Visible
                End Select
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub cmnuDeleteTask_Click(sender As Object, e As RoutedEventArgs) Handles cmnuDeleteTask.Click
        Try
            If lstTasks.SelectedIndex >= 0 Then
                ' Removing by list index is valid because DisplayTasks adds items in Tasks order.
                m_Event.Tasks.RemoveAt(lstTasks.SelectedIndex)
                DisplayTasks()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub cmnuEdit_Click(sender As Object, e As RoutedEventArgs) Handles cmnuEdit.Click
        Try
            If lstTasks.SelectedIndex >= 0 Then
                ' Tag holds the clsTask that DisplayTasks attached to the item.
                Dim Task As clsTask = CType(CType(lstTasks.SelectedItem, ListBoxItem).Tag, clsTask)

                ' The handler edits the task elsewhere and returns it through AddOrUpdateTask.
                RaiseEvent SelectTaskEditor(Task)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub cmnuRun_Click(sender As Object, e As RoutedEventArgs) Handles cmnuRun.Click
        Try
            If lstTasks.SelectedIndex >= 0 Then
                Dim Task As clsTask = CType(CType(lstTasks.SelectedItem, ListBoxItem).Tag, clsTask)

                ' Passes the task to clsTaskList.AddTask without changing the event or its
                ' schedule.
                clsTaskList.AddTask(Task)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Clears and refills the list, which drops the selection, so callers that need it must set
    ''' SelectedIndex again.
    ''' </summary>
    Private Sub DisplayTasks()
        Try
            lstTasks.Items.Clear()

            For Each Task As clsTask In m_Event.Tasks
                Dim li As New ListBoxItem

                li.Content = Task.TaskDescription
                li.Tag = Task
                lstTasks.Items.Add(li)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub lstTasks_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lstTasks.MouseDoubleClick
        ' Reuses the edit handler. Nothing is passed for the args because cmnuEdit_Click does not
        ' read them.
        cmnuEdit_Click(cmnuEdit, Nothing)
    End Sub


    ''' <summary>
    ''' Use Ctrl+Up and Ctrl+Down keys to move tasks up and down the list.
    ''' </summary>
    Private Sub lstTasks_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles lstTasks.PreviewKeyUp
        Try
            If My.Computer.Keyboard.CtrlKeyDown Then

                Dim intListIndex As Integer = lstTasks.SelectedIndex

                If e.Key = Key.Up Then

                    If lstTasks.SelectedIndex > 0 Then
                        ' For example, with A, B, C and B selected at index 1, removing B gives A,
                        ' C. Inserting at 0 gives B, A, C, and selection moves to 0.
                        Dim Task As clsTask = m_Event.Tasks(intListIndex)
                        m_Event.Tasks.RemoveAt(intListIndex)
                        m_Event.Tasks.Insert(intListIndex - 1, Task)
                        DisplayTasks()
                        ' Restores the selection that DisplayTasks cleared, so repeated Ctrl+Up
                        ' keeps moving the same task.
                        lstTasks.SelectedIndex = intListIndex - 1
                    End If
                ElseIf e.Key = Key.Down Then

                    ' The last item cannot move down, and -1 (no selection) is excluded.
                    If lstTasks.SelectedIndex >= 0 AndAlso lstTasks.SelectedIndex < (lstTasks.Items.Count - 1) Then
                        Dim Task As clsTask = m_Event.Tasks(intListIndex)
                        m_Event.Tasks.RemoveAt(intListIndex)
                        m_Event.Tasks.Insert(intListIndex + 1, Task)
                        DisplayTasks()
                        lstTasks.SelectedIndex = (intListIndex + 1)
                    End If

                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub lstTasks_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstTasks.SelectionChanged
        Try
            ' The menu items are enabled only with a selection, which matches the index checks
            ' inside their handlers.
            If lstTasks.SelectedIndex >= 0 Then
                cmnuEdit.IsEnabled = True
                cmnuRun.IsEnabled = True
                cmnuDeleteTask.IsEnabled = True
            Else
                cmnuEdit.IsEnabled = False
                cmnuRun.IsEnabled = False
                cmnuDeleteTask.IsEnabled = False
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub txtDescription_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtDescription.TextChanged
        Try
            ' OK stays disabled until the name has at least one non-space character.
            btnOK.IsEnabled = txtDescription.Text.Trim <> String.Empty
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Try
            ' Reports the event as it was loaded, or Nothing after AddEvent, instead of the values
            ' in the controls.
            RaiseEvent EventEditorClosed(m_OriginalEvent)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


End Class
