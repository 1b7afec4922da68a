''' <summary>
''' Client of the HTTPJolie plugin of DVD Profiler, at clsSettings.IpAddress:PortNum.
''' </summary>
Public Class clsJolie

   ''' <summary>
   ''' Sends one HTTP GET of the query, e.g. ?cmd="ping", with spaces and quotes escaped for the
   ''' request line. Never throws: without contact HTTPResult is empty and Description says why.
   ''' </summary>
   Public Shared Function GetResult(Query As String) As TCPResult
      Dim Result As New TCPResult

      Try
         Using Client As New Net.Sockets.TcpClient(clsSettings.IpAddress, clsSettings.PortNum)
            Dim Stream = Client.GetStream
            Dim Request = $"GET /{Query.Replace(" ", "%20").Replace("""", "%22")} HTTP/1.0{vbCrLf}Host: {clsSettings.IpAddress}:{clsSettings.PortNum}{vbCrLf}{vbCrLf}"
            Dim Bytes = Text.Encoding.UTF8.GetBytes(Request)
            Stream.Write(Bytes, 0, Bytes.Length)

            ' The plugin closes the connection after its reply.
            Dim Reply = New IO.StreamReader(Stream, Text.Encoding.UTF8).ReadToEnd
            ' The status line reads e.g. "HTTP/1.1 200 OK".
            Dim StatusLine = Reply.Split({vbCrLf}, 2, StringSplitOptions.None)(0).Split({" "c}, 3)
            Result.HTTPResult = StatusLine(1)
            If StatusLine.Length > 2 Then Result.Description = StatusLine(2)
            Dim HeaderEnd = Reply.IndexOf(vbCrLf & vbCrLf)
            If HeaderEnd >= 0 Then Result.RawData = Reply.Substring(HeaderEnd + 4)
         End Using
      Catch ex As Exception
         Result.HTTPResult = String.Empty
         Result.Description = $"No contact with HTTPJolie at {clsSettings.IpAddress}:{clsSettings.PortNum}: {ex.Message}"
      End Try

      Return Result
   End Function

   ''' <summary>
   ''' The plugin's version, the body of its ping reply; 0.0 without contact or with an unreadable
   ''' reply.
   ''' </summary>
   Public Shared Function Ping() As Version
      Dim Result = GetResult("?cmd=""ping""")
      Dim JolieVersion As Version = Nothing

      If Result.HTTPResult = "200" AndAlso Version.TryParse(Result.RawData.Trim, JolieVersion) Then Return JolieVersion
      Return New Version(0, 0)
   End Function

End Class
