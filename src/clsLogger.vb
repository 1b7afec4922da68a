''' <summary>
''' Writes a per-day, append-only text log and lets the user open it or its folder. InitLog must run
''' first: it sets the shared folder and file name that Log, ShowLog and OpenLogFolder all read, and
''' prunes old logs before the first entry is written.
''' </summary>
Public Class clsLogger
   Private Shared m_LogFile As String
   Private Shared m_LogPath As String

   Shared Sub InitLog(LogPath As String)
      Try
         If Not IO.Directory.Exists(LogPath) Then
            IO.Directory.CreateDirectory(LogPath)
         End If
         m_LogPath = LogPath
         ' The trailing backslash lets the file name, and the names used in DeleteOldLogs, be
         ' joined to the folder by plain concatenation.
         If Not m_LogPath.EndsWith("\") Then
            m_LogPath &= "\"
         End If
         ' Pruning runs before today's file is created, so afterwards up to eight logs can exist.
         DeleteOldLogs(m_LogPath)
         m_LogFile = m_LogPath & "DvdpScheduler3_" & Format(Now, "yyyyMMdd") & ".log"
         Log($"DvdpScheduler starting.{vbCrLf}")
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Shared Sub Log(Data As String, Optional DateStamp As Boolean = True)
      Try
         Dim LogData As String

         If DateStamp = True Then
            LogData = $"{Now.ToString} {Data}{vbCrLf}"
         Else
            LogData = $"{Data}{vbCrLf}"
         End If

         My.Computer.FileSystem.WriteAllText(m_LogFile, LogData, True)

      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Shared Sub DeleteOldLogs(Path As String)
      Try
         Dim di As New IO.DirectoryInfo(Path)
         Dim Files = di.GetFiles("*.log")

         Dim TotalFiles As Integer = Files.Count
         If TotalFiles > 7 Then
            Dim Offset As Integer
            Dim SL As New SortedList(Of Date, String)

            For Each f In Files
               SL.Add(f.CreationTime, f.Name)
            Next
            ' The SortedList orders files oldest first by creation time. With 10 files, Offset is
            ' 2, so indices 2, 1 and 0 are deleted and the seven newest remain.
            Offset = SL.Count - 7 - 1 ' Last file zero based
            For i As Integer = Offset To 0 Step -1
               IO.File.Delete($"{Path}{SL.Values(i)}")
            Next
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try

   End Sub

   Public Shared Sub ShowLog()
      Try
         If IO.File.Exists(m_LogFile) Then
            Process.Start(m_LogFile)
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try

   End Sub

   Public Shared Sub OpenLogFolder()
      Process.Start(m_LogPath)
   End Sub

End Class
