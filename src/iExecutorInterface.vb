''' <summary>
''' Contract for every task type: the host sets TaskData and TaskSubData, calls RunTask, then reads
''' the outcome from TaskFinished and ErrorDescription.
''' </summary>
Public Interface iExecutorInterface
    Sub RunTask()
    Event TaskFinished(TaskID As Guid, Result As Integer)
    ReadOnly Property ExecutorDescription As String
    ReadOnly Property TaskType As clsCommon.eTaskType
    Property TaskDescription As String
    ReadOnly Property TaskID As Guid
    Property TaskData As String
    Property TaskSubData As String
    ReadOnly Property ErrorDescription As Object
End Interface
