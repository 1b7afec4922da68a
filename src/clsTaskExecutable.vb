' Starts the program whose path is in TaskData and passes TaskSubData as its command-line
' arguments. RunTask is the only entry point. The task raises TaskFinished once per run, with 0 on
' success or -1 on failure. A host therefore sets TaskData and TaskSubData first and reads
' ErrorDescription inside the event handler.
Imports System.IO

Public Class clsTaskExecutable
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
            Return "Run executable"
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
            ' In Visual Basic a Nothing string compares equal to String.Empty, so a description
            ' that was never set, or was set blank, falls back to ExecutorDescription.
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
            Return clsCommon.eTaskType.Executable
        End Get
    End Property

    Public Sub RunTask() Implements iExecutorInterface.RunTask
        RunExecutable()
    End Sub

    Private Sub RunExecutable()
        Dim r As Integer = 0

        Try
            If System.IO.File.Exists(m_TaskData) Then
                m_Error = String.Empty
                Dim ProcessInfo As New ProcessStartInfo

                ProcessInfo.FileName = m_TaskData
                ' When TaskSubData is Nothing or empty, Arguments stays unset and the program
                ' starts with no arguments.
                If Not m_TaskSubData = String.Empty Then ProcessInfo.Arguments = m_TaskSubData

                ' Process.Start can return Nothing when it creates no new process, hence the
                ' null-conditional Dispose. The process is not waited on, so a result of 0 means
                ' it was launched, not that it finished.
                Process.Start(ProcessInfo)?.Dispose()

            Else
                r = -1
                m_Error = $"File {m_TaskData} does not exist."
            End If

        Catch ex As Exception
            r = -1
            m_Error = ex.Message
        End Try

        ' Raised after the Try block, so listeners hear once per run whether the launch succeeded,
        ' the file was missing or an exception was caught.
        RaiseEvent TaskFinished(TaskID:=TaskID, Result:=r)

    End Sub
End Class
