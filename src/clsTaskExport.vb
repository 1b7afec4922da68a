' Exports the collection to the file path held in TaskData. The task writes a command script to a
' temp file and asks clsJolie.GetResult to run it. TaskSubData selects what is exported:
' "Flagged", "Filtered", or otherwise the name of a collection type. Once the request returns, the
' script is deleted and the size of the output file is checked. TaskFinished then reports 0 or -1,
' and ErrorDescription explains any failure.
Imports System.IO

Public Class clsTaskExport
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
            Return "Export collection"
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
            ' A Nothing or empty description equals String.Empty in Visual Basic, so the default
            ' executor description is returned.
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
            Return clsCommon.eTaskType.Export
        End Get
    End Property

    Public Sub RunTask() Implements iExecutorInterface.RunTask
        RunExport()
    End Sub


    Sub RunExport()
        Dim r As Integer = 0

        Try
            ' Only the target's folder has to exist. GetDirectoryName returns Nothing for a root
            ' or Nothing path, and Directory.Exists treats Nothing as missing, so those cases take
            ' the Else branch.
            If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(m_TaskData)) Then
                m_Error = String.Empty

                ' The same fixed name is used by clsTaskUpload, so each run overwrites any earlier
                ' script at this path.
                Dim ExportRequestFile As String = IO.Path.Combine(IO.Path.GetTempPath, "DpBackup.txt")

                Dim ExportRequest As String
                Select Case m_TaskSubData
                    Case "Flagged" : ExportRequest = $"ExportXMLFlagged ""{m_TaskData}"""
                    Case "Filtered" : ExportRequest = $"ExportXMLFiltered ""{m_TaskData}"""
                    ' Any other value, Nothing included, is treated as a collection type. For
                    ' example, "Owned" gives three CRLF-separated lines: CollectionType "Owned",
                    ' then ClearAllFilters, then ExportXMLFiltered with the quoted path. The
                    ' export therefore covers that whole type.
                    Case Else : ExportRequest = $"CollectionType ""{m_TaskSubData}""{vbCrLf}" &
                                                $"ClearAllFilters{vbCrLf}" &
                                                $"ExportXMLFiltered ""{m_TaskData}"""

                End Select

                IO.File.WriteAllText(ExportRequestFile, ExportRequest)

                ' The script path is sent quoted inside a run command, so the file must still
                ' exist when this call is made.
                Dim JolieResult As TCPResult = clsJolie.GetResult($"?cmd=""run""&file=""{ExportRequestFile}""")
                If Not JolieResult.HTTPResult = "200" Then
                    m_Error = JolieResult.Description
                    r = -1
                End If

                ' Deleted once the call returns, whether or not the status was 200.
                System.IO.File.Delete(ExportRequestFile)

                'Check for empty XML
                Dim ExportFile As FileInfo = New FileInfo(m_TaskData)
                ' An output under 120 bytes is treated as an export with no entries. The check
                ' also runs after a failed request and then replaces that request's error text. If
                ' the file was never created, Length throws and the catch reports that exception's
                ' message instead.
                If ExportFile.Length < 120 Then
                    r = -1
                    m_Error = "Empty export"
                End If

            Else
                r = -1
                m_Error = $"Directory {System.IO.Path.GetDirectoryName(m_TaskData)} does not exist."
            End If

        Catch ex As Exception
            r = -1
            m_Error = ex.Message
        End Try

        RaiseEvent TaskFinished(TaskID:=TaskID, Result:=r)

    End Sub
End Class
