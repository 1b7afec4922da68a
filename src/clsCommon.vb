''' <summary>
''' Shared parts of the program: the task and repeat kinds, the event store (kept in list order and
''' keyed by clsEvent.ID), the table of task kinds, and the factories for executors and editor
''' panels.
''' </summary>
Public Class clsCommon

   Public Enum eTaskType
      Undefined
      Executable
      Sleep
      HTTPJolie
      Export
      Upload
      ExitProfiler
      Backup
      CommandFile
   End Enum

   ''' <summary>
   ''' The order matches the items of the event editor's interval combo, whose index is stored as
   ''' the repeat type.
   ''' </summary>
   Public Enum eRepeatType
      Once
      Day
      Week
      Month
      OnDemand
   End Enum

   Public Shared TypeExecutors As New List(Of iExecutorInterface)
   Public Shared dtTaskTypes As New DataTable
   Private Shared m_Events As New List(Of clsEvent)

   Public Shared Sub CreateDict()
      m_Events = New List(Of clsEvent)
   End Sub

   ''' <summary>
   ''' Fills the store from the text of Events.json, keeping its order.
   ''' </summary>
   Public Shared Sub BuildDictFromJson(Json As String)
      m_Events = If(Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of clsEvent))(Json), New List(Of clsEvent))
   End Sub

   Public Shared Function NumDictEntries() As Integer
      Return m_Events.Count
   End Function

   Public Shared Function GetDictValue(Index As Integer) As clsEvent
      Return m_Events(Index)
   End Function

   Public Shared Function GetDictKey(Index As Integer) As Guid
      Return m_Events(Index).ID
   End Function

   Public Shared Function DictContainsKey(ID As Guid) As Boolean
      Return m_Events.Exists(Function(E) E.ID = ID)
   End Function

   Public Shared Sub AddDictEntry(objEvent As clsEvent)
      m_Events.Add(objEvent)
   End Sub

   ''' <summary>
   ''' Replaces the entry with the same ID in its place.
   ''' </summary>
   Public Shared Sub SetDictEntry(objEvent As clsEvent)
      m_Events(m_Events.FindIndex(Function(E) E.ID = objEvent.ID)) = objEvent
   End Sub

   Public Shared Sub RemoveDictEntry(ID As Guid)
      m_Events.RemoveAll(Function(E) E.ID = ID)
   End Sub

   ''' <summary>
   ''' Swaps the entry with the one above it; False, and no change, for the first entry.
   ''' </summary>
   Public Shared Function MoveUp(Index As Integer) As Boolean
      If Index < 1 OrElse Index >= m_Events.Count Then Return False
      Swap(Index, Index - 1)
      Return True
   End Function

   ''' <summary>
   ''' Swaps the entry with the one below it; False, and no change, for the last entry.
   ''' </summary>
   Public Shared Function MoveDown(Index As Integer) As Boolean
      If Index < 0 OrElse Index >= m_Events.Count - 1 Then Return False
      Swap(Index, Index + 1)
      Return True
   End Function

   Private Shared Sub Swap(First As Integer, Second As Integer)
      Dim objEvent = m_Events(First)
      m_Events(First) = m_Events(Second)
      m_Events(Second) = objEvent
   End Sub

   ''' <summary>
   ''' One executor per task kind, in eTaskType order, and a table row for each in the same order:
   ''' the task editor uses the grid's row index as index into TypeExecutors and hides the third
   ''' column, TaskType.
   ''' </summary>
   Public Shared Sub Initiate()
      TypeExecutors = New List(Of iExecutorInterface)
      dtTaskTypes = New DataTable
      dtTaskTypes.Columns.Add("Task")
      dtTaskTypes.Columns.Add("Description")
      dtTaskTypes.Columns.Add("TaskType", GetType(eTaskType))
      For Each TaskType As eTaskType In [Enum].GetValues(GetType(eTaskType))
         If TaskType <> eTaskType.Undefined Then
            Dim Executor = GetExecutor(TaskType)
            TypeExecutors.Add(Executor)
            dtTaskTypes.Rows.Add(TaskType.ToString, Executor.ExecutorDescription, TaskType)
         End If
      Next
   End Sub

   ''' <summary>
   ''' A new executor on every call, since the task list listens to it for one run only.
   ''' </summary>
   Public Shared Function GetExecutor(TaskType As eTaskType) As iExecutorInterface
      Select Case TaskType
         Case eTaskType.Executable : Return New clsTaskExecutable
         Case eTaskType.Sleep : Return New clsTaskSleep
         Case eTaskType.HTTPJolie : Return New clsTaskHTTPJolie
         Case eTaskType.Export : Return New clsTaskExport
         Case eTaskType.Upload : Return New clsTaskUpload
         Case eTaskType.ExitProfiler : Return New clsTaskExitProfiler
         Case eTaskType.Backup : Return New clsTaskBackup
         Case eTaskType.CommandFile : Return New clsTaskCommandFile
         Case Else : Throw New ArgumentException($"Unexpected task type {TaskType}")
      End Select
   End Function

   ''' <summary>
   ''' A new editor panel for the task kind.
   ''' </summary>
   Public Shared Function GetGui(TaskType As eTaskType) As iGuiInterface
      Select Case TaskType
         Case eTaskType.Executable : Return New ucTaskExecutable
         Case eTaskType.Sleep : Return New ucTaskSleep
         Case eTaskType.HTTPJolie : Return New ucTaskHTTPJolie
         Case eTaskType.Export : Return New ucTaskExport
         Case eTaskType.Upload : Return New ucTaskUpload
         Case eTaskType.ExitProfiler : Return New ucTaskExitProfiler
         Case eTaskType.Backup : Return New ucTaskBackup
         Case eTaskType.CommandFile : Return New ucTaskCommandFile
         Case Else : Throw New ArgumentException($"Unexpected task type {TaskType}")
      End Select
   End Function

   ''' <summary>
   ''' For example 1 minute 5.2 seconds gives "00:01:05.2".
   ''' </summary>
   Public Shared Function FormatElapsed(Elapsed As TimeSpan) As String
      Return Elapsed.ToString("hh\:mm\:ss\.f")
   End Function

End Class
