''' <summary>
''' Holds one unit of work for the task list: a type, free-form data, sub-data and description
''' strings, and an identifier.
''' </summary>
Public Class clsTask
   Private _TaskType As clsCommon.eTaskType
   Private _TaskData, _TaskSubData, _TaskDescription As String
   Private _TaskID As Guid

   ''' <summary>
   ''' New tasks start with empty strings rather than Nothing and get a fresh Guid, so two tasks
   ''' with equal data still have distinct TaskID values.
   ''' </summary>
   Sub New(TaskType As clsCommon.eTaskType)
      TaskData = String.Empty
      TaskSubData = String.Empty
      TaskDescription = String.Empty
      TaskID = Guid.NewGuid()
      Me.TaskType = TaskType
   End Sub

   Public Property TaskType() As clsCommon.eTaskType
      Get
         Return _TaskType
      End Get
      Set(ByVal value As clsCommon.eTaskType)
         _TaskType = value
      End Set
   End Property

   Public Property TaskData() As String
      Get
         Return _TaskData
      End Get
      Set(ByVal value As String)
         _TaskData = value
      End Set
   End Property

   Public Property TaskSubData() As String
      Get
         Return _TaskSubData
      End Get
      Set(ByVal value As String)
         _TaskSubData = value
      End Set
   End Property

   Public Property TaskDescription() As String
      Get
         Return _TaskDescription
      End Get
      Set(ByVal value As String)
         _TaskDescription = value
      End Set
   End Property

   ''' <summary>
   ''' TaskID can be overwritten after construction, so uniqueness holds only while callers don't
   ''' assign duplicate values.
   ''' </summary>
   Public Property TaskID() As Guid
      Get
         Return _TaskID
      End Get
      Set(ByVal value As Guid)
         _TaskID = value
      End Set
   End Property
End Class
