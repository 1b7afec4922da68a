''' <summary>
''' Has the plugin run the command file in TaskData. TaskSubData is not used.
''' </summary>
Public Class clsTaskCommandFile
    Implements iExecutorInterface
    ''' <summary>
    ''' Raised once after every RunCommandFile, whatever the outcome: 0 when the plugin answered
    ''' 200, otherwise -1 with the reason in ErrorDescription.
    ''' </summary>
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
            Return "Run command file"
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
            ' Nothing equals String.Empty in VB, so an unset description falls back to the fixed
            ' executor text as well.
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
            Return clsCommon.eTaskType.CommandFile
        End Get
    End Property

    Public Sub RunTask() Implements iExecutorInterface.RunTask
        RunCommandFile()
    End Sub


    Sub RunCommandFile()
        Dim r As Integer = 0

        Try
            ' The file is checked on this machine before the plugin is asked to run it, so a
            ' missing file fails without any network call.
            If System.IO.File.Exists(m_TaskData) Then
                m_Error = String.Empty

                ' GetResult escapes spaces and quotes for the request line; for example, file
                ' C:\My Cmds\a.txt is sent as ?cmd=%22run%22&file=%22C:\My%20Cmds\a.txt%22.
                Dim JolieResult As TCPResult = clsJolie.GetResult($"?cmd=""run""&file=""{m_TaskData}""")
                ' Without contact HTTPResult is empty, so the run fails here as well and takes the
                ' no-contact description.
                If Not JolieResult.HTTPResult = "200" Then
                    m_Error = JolieResult.Description
                    r = -1
                End If
            Else
                r = -1
                m_Error = $"File {m_TaskData} does not exist."
            End If

        Catch ex As Exception
            ' Any exception ends the run with -1 and its message, and TaskFinished is still raised
            ' below.
            r = -1
            m_Error = ex.Message
        End Try

        RaiseEvent TaskFinished(TaskID:=TaskID, Result:=r)

    End Sub
End Class
