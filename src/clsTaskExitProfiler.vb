''' <summary>
''' Asks the running application to close by sending clsJolie.GetResult a request that triggers the
''' exit item of the main form's File menu. The request is built entirely from constants, so RunTask
''' needs no prior setup. The response status decides the result: TaskFinished reports 0 for "200"
''' and -1 otherwise. A failure or a caught exception leaves its text in ErrorDescription for
''' listeners to read inside the handler.
''' </summary>
Public Class clsTaskExitProfiler
    Implements iExecutorInterface
    Public Event TaskFinished(TaskID As Guid, Result As Integer) Implements iExecutorInterface.TaskFinished
    Private m_Error As String = String.Empty
    Private m_Guid As Guid = Guid.NewGuid
    Private m_TaskData As String
    Private m_TaskSubData As String
    Private m_TaskDescription As String

    Public ReadOnly Property ErrorDescription As Object Implements iExecutorInterface.ErrorDescription
        Get
            Return m_Error
        End Get
    End Property

    Public ReadOnly Property ExecutorDescription As String Implements iExecutorInterface.ExecutorDescription
        Get
            Return "Exit Profiler"
        End Get
    End Property

    Property TaskData As String Implements iExecutorInterface.TaskData
        Get
            Return m_TaskData
        End Get
        Set(value As String)
            m_TaskData = value
        End Set
    End Property

    Public Property TaskDescription As String Implements iExecutorInterface.TaskDescription
        Get
            ' A Nothing or empty description compares equal to String.Empty in Visual Basic, so
            ' the fixed executor description is shown instead.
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

    Property TaskSubData As String Implements iExecutorInterface.TaskSubData
        Get
            Return m_TaskSubData
        End Get
        Set(value As String)
            m_TaskSubData = value
        End Set
    End Property

    Public ReadOnly Property TaskType As clsCommon.eTaskType Implements iExecutorInterface.TaskType
        Get
            Return clsCommon.eTaskType.ExitProfiler
        End Get
    End Property

    Public Sub RunTask() Implements iExecutorInterface.RunTask
        RunExit()
    End Sub


    Sub RunExit()
        Dim r As Integer = 0

        Try

            ' Cleared first so that an error text from an earlier run does not remain after a run
            ' that succeeds.
            m_Error = String.Empty

            ' The doubled quotes become literal quote characters, so every parameter value reaches
            ' the query string wrapped in quotes.
            Dim JolieResult As TCPResult = clsJolie.GetResult($"?cmd=""triggermenu""&form=""main""&menu=""mainform""&menupath=""file""&menuitem=""exit dvd profiler""")
            ' HTTPResult is compared as text, so any status other than exactly "200" counts as
            ' failure and the response's Description becomes the error.
            If Not JolieResult.HTTPResult = "200" Then
                m_Error = JolieResult.Description
                r = -1
            End If

        Catch ex As Exception
            r = -1
            m_Error = ex.Message
        End Try

        ' Raised after the Try block, so every run ends with exactly one notification, whether the
        ' request failed or threw.
        RaiseEvent TaskFinished(TaskID:=TaskID, Result:=r)

    End Sub
End Class
