''' <summary>
''' The HTTPJolie plugin's reply to one request.
''' </summary>
Public Class TCPResult
   ''' <summary>
   ''' The status code as text, e.g. "200"; empty when there was no contact.
   ''' </summary>
   Public HTTPResult As String = String.Empty
   ''' <summary>
   ''' The reason phrase, where the plugin gives its error text, or why there was no contact.
   ''' </summary>
   Public Description As String = String.Empty
   ''' <summary>
   ''' The body of the reply.
   ''' </summary>
   Public RawData As String = String.Empty
End Class
