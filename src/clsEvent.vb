''' <summary>
''' A scheduled event: when it runs, how it repeats and the tasks it queues.
''' </summary>
Public Class clsEvent
   Public Property ID As Guid
   Public Property EventName As String = String.Empty
   ''' <summary>
   ''' The time of day; the date part is 1 January 0001, as TimeOfDay's.
   ''' </summary>
   Public Property EventTime As Date
   Public Property NextEventDate As Date
   Public Property RepeatType As clsCommon.eRepeatType
   Public Property RepeatOccurence As Integer
   ''' <summary>
   ''' 1 January 0001 means never run.
   ''' </summary>
   Public Property LastTimeRun As Date
   Public Property Tasks As New List(Of clsTask)

   ''' <summary>
   ''' An independent copy, tasks included, so that changes to this event do not reach it.
   ''' </summary>
   Public Function Copy() As clsEvent
      Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of clsEvent)(Newtonsoft.Json.JsonConvert.SerializeObject(Me))
   End Function
End Class
