Imports DvdpScheduler3.clsCommon

''' <summary>
''' The event store and the table of task kinds, as MainWindow, ucEventEditor and ucTaskEditor use
''' them.
''' </summary>
Public Class CommonTests
    ''' <summary>
    ''' Gives every scheduling field a non-default value, with EventTime on the zero date as
    ''' clsEvent expects, so a round trip that dropped any field would fail the asserts.
    ''' </summary>
    Private Shared Function NewEvent(Name As String, ParamArray Tasks() As clsTask) As clsEvent
        Return New clsEvent With {.ID = Guid.NewGuid, .EventName = Name, .EventTime = New Date(1, 1, 1, 22, 30, 0),
            .NextEventDate = New Date(2027, 1, 5), .RepeatType = eRepeatType.Week, .RepeatOccurence = 2, .Tasks = Tasks.ToList}
    End Function

    ''' <summary>
    ''' Returns the store order as a comma list, for example A,B,C, so that one assert checks both
    ''' content and order.
    ''' </summary>
    Private Shared Function StoredNames() As String
        Return String.Join(",", Enumerable.Range(0, NumDictEntries).Select(Function(i) GetDictValue(i).EventName))
    End Function

    <Fact>
    Sub SavedEventsAreReadBackInOrderWithTheirFields()
        ' The store is Shared, so each test starts by emptying it; otherwise entries from another
        ' test would shift the indices.
        CreateDict()
        Dim First = NewEvent("Nightly", NewTask(eTaskType.Export, "Export owned", "/data/owned.xml", "Owned"), NewTask(eTaskType.Sleep, "Nap", "5"))
        First.LastTimeRun = New Date(2026, 12, 1, 3, 0, 0)
        AddDictEntry(First)
        AddDictEntry(NewEvent("Second"))
        clsClosing.DataPath = NewFolder()
        ' Saves to disk and reads the file text back, which tests the JSON round trip of events
        ' and their nested tasks end to end.
        clsClosing.SaveConfiguration()

        CreateDict()
        BuildDictFromJson(File.ReadAllText(Path.Combine(clsClosing.DataPath, "Events.json")))

        Assert.Equal("Nightly,Second", StoredNames)
        Dim Loaded = GetDictValue(0)
        ' The ID has to survive the round trip, since SetDictEntry, RemoveDictEntry and
        ' DictContainsKey all find entries by it.
        Assert.Equal(First.ID, GetDictKey(0))
        Assert.Equal(New Date(1, 1, 1, 22, 30, 0), Loaded.EventTime)
        Assert.Equal(New Date(2027, 1, 5), Loaded.NextEventDate)
        Assert.Equal(eRepeatType.Week, Loaded.RepeatType)
        Assert.Equal(2, Loaded.RepeatOccurence)
        Assert.Equal(First.LastTimeRun, Loaded.LastTimeRun)
        Assert.Equal(2, Loaded.Tasks.Count)
        With Loaded.Tasks(0)
            Assert.Equal(First.Tasks(0).TaskID, .TaskID)
            Assert.Equal(eTaskType.Export, .TaskType)
            Assert.Equal("/data/owned.xml", .TaskData)
            Assert.Equal("Owned", .TaskSubData)
            Assert.Equal("Export owned", .TaskDescription)
        End With
        Assert.Equal("Nap", Loaded.Tasks(1).TaskDescription)
    End Sub

    <Fact>
    Sub MovingStopsAtTheEdges()
        CreateDict()
        For Each Name In {"A", "B", "C"}
            AddDictEntry(NewEvent(Name))
        Next

        ' At the edges both calls return False and leave the order as it was.
        Assert.False(MoveUp(0))
        Assert.False(MoveDown(2))
        Assert.Equal("A,B,C", StoredNames)
        ' MoveUp(2) swaps C with B, giving A,C,B; MoveDown(0) then swaps A with C, giving C,A,B.
        Assert.True(MoveUp(2))
        Assert.Equal("A,C,B", StoredNames)
        Assert.True(MoveDown(0))
        Assert.Equal("C,A,B", StoredNames)
    End Sub

    ''' <summary>
    ''' The event editor changes the stored event's tasks in place and hands back its Copy on
    ''' Cancel, which MainWindow stores again.
    ''' </summary>
    <Fact>
    Sub CancelledEditRestoresTheEventFromItsCopy()
        CreateDict()
        AddDictEntry(NewEvent("Before"))
        Dim Edited = NewEvent("Edited", NewTask(eTaskType.Sleep, "Nap", "5"))
        AddDictEntry(Edited)
        ' Copy goes through JSON, so the changes made below to Edited and its task list do not
        ' reach Original.
        Dim Original = Edited.Copy()

        Edited.Tasks(0).TaskData = "60"
        Edited.Tasks.Add(NewTask(eTaskType.Upload, "Upload"))
        Edited.EventName = "Changed"
        ' SetDictEntry puts the copy at the edited entry's own index, so the entry keeps its place
        ' after Before.
        If DictContainsKey(Original.ID) Then SetDictEntry(Original)

        ' The name reverts from Changed, and the order is unchanged.
        Assert.Equal("Before,Edited", StoredNames)
        Assert.Equal(1, GetDictValue(1).Tasks.Count)
        Assert.Equal("5", GetDictValue(1).Tasks(0).TaskData)
    End Sub

    <Fact>
    Sub EachTaskTypeRowMatchesItsExecutor()
        Initiate()

        ' Eight rows, one for each eTaskType value except Undefined.
        Assert.Equal(8, dtTaskTypes.Rows.Count)
        For idx = 0 To dtTaskTypes.Rows.Count - 1
            Dim TaskType As eTaskType = dtTaskTypes.Rows(idx).Item("TaskType")
            ' Row idx and TypeExecutors(idx) must agree on the task kind, which shows the two
            ' lists were filled in the same order.
            Assert.Equal(TaskType, TypeExecutors(idx).TaskType)
            Dim Executor = GetExecutor(TaskType)
            Assert.Equal(TaskType, Executor.TaskType)
            ' GetExecutor builds a new instance on every call, so it never hands back the one held
            ' in TypeExecutors.
            Assert.NotSame(TypeExecutors(idx), Executor)
        Next
    End Sub
End Class
