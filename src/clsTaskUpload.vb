' Starts an upload of the collection by writing a fixed one-line command script to a temp file and
' asking clsJolie.GetResult to run it. The task reads neither TaskData nor TaskSubData, so RunTask
' needs no prior setup. The outcome is reported through TaskFinished as 0 or -1. On failure,
' ErrorDescription holds the response description or the exception message.
Imports System.IO

Public Class clsTaskUpload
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
            Return "Upload collection"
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
            ' the default executor description is returned.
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
            Return clsCommon.eTaskType.Upload
        End Get
    End Property

    Public Sub RunTask() Implements iExecutorInterface.RunTask
        RunUpload()
    End Sub

    Private Sub RunUpload()
        Dim r As Integer = 0

        Try

            ' clsTaskExport uses this same temp path. If the two tasks run at the same time, one
            ' can overwrite the other's script before it is run.
            Dim UploadRequestFile As String = IO.Path.Combine(IO.Path.GetTempPath, "DpBackup.txt")

            Dim UploadRequest As String = "DVDProfilerOnlineSync Upload"

            IO.File.WriteAllText(UploadRequestFile, UploadRequest)

            ' The script path is passed quoted inside a run command; the file is read by whatever
            ' handles the request.
            Dim JolieResult As TCPResult = clsJolie.GetResult($"?cmd=""run""&file=""{UploadRequestFile}""")
            ' Any status text other than exactly "200" counts as failure, and the response's
            ' Description is kept as the error.
            If Not JolieResult.HTTPResult = "200" Then
                m_Error = JolieResult.Description
                r = -1
            End If

            ' Removed once the call returns, whatever status came back.
            System.IO.File.Delete(UploadRequestFile)

        Catch ex As Exception
            r = -1
            m_Error = ex.Message
        End Try

        RaiseEvent TaskFinished(TaskID:=TaskID, Result:=r)

    End Sub
End Class
