''' <summary>
''' Backs up the collection to the file TaskSubData in the folder TaskData.
''' </summary>
Public Class clsTaskBackup
    Implements iExecutorInterface
    ''' <summary>
    ''' Raised once at the end of every RunBackup, on the calling thread: Result is 0 on success and
    ''' -1 on any failure, and ErrorDescription then holds the reason.
    ''' </summary>
    Public Event TaskFinished(TaskID As Guid, Result As Integer) Implements iExecutorInterface.TaskFinished
    Private m_Error As String = String.Empty
    ''' <summary>
    ''' Each instance gets a fresh ID, so every executor that clsCommon.GetExecutor builds reports
    ''' under its own TaskID.
    ''' </summary>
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
            Return "Backup collection"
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
            ' In VB, Nothing compares equal to String.Empty, so a description that was never set
            ' also falls back to the fixed executor text.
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
            Return clsCommon.eTaskType.Backup
        End Get
    End Property

    Public Sub RunTask() Implements iExecutorInterface.RunTask
        RunBackup()
    End Sub


    Sub RunBackup()
        Dim r As Integer = 0

        Try
            ' TaskData is the target folder and TaskSubData is the file name combined onto it; for
            ' example, folder C:\Bak and name Coll.dat give C:\Bak\Coll.dat.
            If System.IO.Directory.Exists(m_TaskData) Then
                ' Cleared here so that an error from an earlier run on this instance does not
                ' linger after a successful one.
                m_Error = String.Empty

                ' The export and upload tasks write the same temp file name, so they must not run
                ' at the same time.
                Dim BackupRequestFile As String = IO.Path.Combine(IO.Path.GetTempPath, "DpBackup.txt")
                ' The request file holds a single line, the word Backup followed by the quoted
                ' target path, and the plugin is then asked to run that file.
                IO.File.WriteAllText(BackupRequestFile, $"Backup ""{IO.Path.Combine(m_TaskData, m_TaskSubData)}""")

                Dim JolieResult As TCPResult = clsJolie.GetResult($"?cmd=""run""&file=""{BackupRequestFile}""")
                ' Any status other than 200 counts as failure, including the empty status that
                ' GetResult gives when there is no contact; the reason phrase or the no-contact
                ' text becomes the error.
                If Not JolieResult.HTTPResult = "200" Then
                    m_Error = JolieResult.Description
                    r = -1
                End If

                ' Deleted only after the plugin call has returned.
                System.IO.File.Delete(BackupRequestFile)
            Else
                r = -1
                m_Error = $"Directory {m_TaskData} does not exist."
            End If

        Catch ex As Exception
            ' Any exception still ends the run with -1 and its message, so TaskFinished below is
            ' raised in every case.
            r = -1
            m_Error = ex.Message
        End Try

        RaiseEvent TaskFinished(TaskID:=TaskID, Result:=r)

    End Sub
End Class
