''' <summary>
''' Blocks the calling thread for the number of whole seconds given in TaskData and then raises
''' TaskFinished. The result is 0 after a completed wait. A value that cannot be turned into a valid
''' delay gives -1, with the exception message in ErrorDescription. Listeners are therefore notified
''' only after the full delay has passed.
''' </summary>
Public Class clsTaskSleep
    Implements iExecutorInterface
    Public Event TaskFinished(TaskID As Guid, Result As Integer) Implements iExecutorInterface.TaskFinished
    Private m_Error As String = String.Empty
    Private m_Guid As Guid = Guid.NewGuid
    Private m_TaskData As String
    Private m_TaskDescription As String
    Private m_TaskSubData As String

    Public ReadOnly Property ErrorDescription As Object Implements iExecutorInterface.ErrorDescription
        Get
            Return m_Error
        End Get
    End Property

    Public ReadOnly Property ExecutorDescription As String Implements iExecutorInterface.ExecutorDescription
        Get
            Return "Sleep # of seconds"
        End Get
    End Property

    Public Property TaskData As String Implements iExecutorInterface.TaskData
        Get
            Return m_TaskData
        End Get
        Set(value As String)
            m_TaskData = value
        End Set
    End Property

    Public Property TaskDescription As String Implements iExecutorInterface.TaskDescription
        Get
            ' Because a Nothing string equals String.Empty in Visual Basic, an unset description
            ' falls back to ExecutorDescription.
            If Not m_TaskDescription = String.Empty Then
                Return m_TaskDescription
            Else
                Return ExecutorDescription
            End If

        End Get
        Set(value As String)
            m_TaskDescription = value
        End Set
    End Property

    Public ReadOnly Property TaskID As Guid Implements iExecutorInterface.TaskID
        Get
            Return m_Guid
        End Get
    End Property

    Public Property TaskSubData As String Implements iExecutorInterface.TaskSubData
        Get
            Return m_TaskSubData
        End Get
        Set(value As String)
            m_TaskSubData = value
        End Set
    End Property

    Public ReadOnly Property TaskType As clsCommon.eTaskType Implements iExecutorInterface.TaskType
        Get
            Return clsCommon.eTaskType.Sleep
        End Get
    End Property

    Public Sub RunTask() Implements iExecutorInterface.RunTask
        RunSleep()
    End Sub

    Sub RunSleep()
        Dim r As Integer = 0

        Try

            ' CInt rounds halves to even, so "2.5" sleeps 2 seconds and "30" sleeps 30000 ms.
            ' Non-numeric text throws on conversion, and a negative result makes Sleep throw.
            ' Values above 2147483 overflow the Integer multiplication. All of these land in the
            ' catch below.
            System.Threading.Thread.Sleep(CInt(m_TaskData) * 1000)

        Catch ex As Exception
            r = -1
            m_Error = ex.Message
        End Try

        ' Raised on the thread that slept, after the delay or after the caught exception.
        RaiseEvent TaskFinished(TaskID:=TaskID, Result:=r)

    End Sub
End Class
