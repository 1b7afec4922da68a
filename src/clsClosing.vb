''' <summary>
''' Keeps the configuration: every event, in store order, in Events.json in DataPath.
''' </summary>
Public Class clsClosing
   Public Shared DataPath As String

   Public Shared Sub SaveConfiguration()
      Try
         Dim Events As New List(Of clsEvent)
         For index = 0 To clsCommon.NumDictEntries() - 1
            Events.Add(clsCommon.GetDictValue(index))
         Next
         IO.File.WriteAllText(IO.Path.Combine(DataPath, "Events.json"), Newtonsoft.Json.JsonConvert.SerializeObject(Events, Newtonsoft.Json.Formatting.Indented))
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
End Class
