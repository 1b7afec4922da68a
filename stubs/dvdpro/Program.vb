' Stand-in for DVD Profiler (dvdpro.exe) with its HTTP plugin HTTPJolie, which can't be had here.
' It listens on 127.0.0.1 at the port given as its argument (41415 when none), answers the requests
' that DvdpScheduler3 sends and does their work on the collection in Collection.xml beside it.
Module Program
    Private Collection As XElement

    Sub Main(Args As String())
        Collection = XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Collection.xml"))
        Dim Port = If(Args.Length > 0, CInt(Args(0)), 41415)
        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine($"DVD Profiler stand-in: HTTPJolie listens on 127.0.0.1:{Port}")
        Dim Running = True
        Do While Running
            Using Client = Listener.AcceptTcpClient(), Stream = Client.GetStream()
                Dim Reader As New StreamReader(Stream)
                ' The request line reads e.g. GET /?cmd=%22ping%22 HTTP/1.0.
                Dim Target = Reader.ReadLine().Split(" "c)(1)
                Do While Reader.ReadLine() <> String.Empty
                Loop
                Running = Answer(Stream, Target)
            End Using
        Loop
        Listener.Stop()
    End Sub

    ''' <summary>
    ''' Answers one request; False when it asked the program to end.
    ''' </summary>
    Private Function Answer(Stream As Stream, Target As String) As Boolean
        Dim Request = Uri.UnescapeDataString(Target.Substring(Math.Max(Target.IndexOf("?"c), 0)))
        Console.WriteLine($"Request {Request}")
        Dim Query As New Dictionary(Of String, String)
        For Each Pair In Target.Substring(Target.IndexOf("?"c) + 1).Split("&"c)
            Dim Parts = Pair.Split({"="c}, 2)
            If Parts.Length = 2 Then Query(Parts(0)) = Unquote(Uri.UnescapeDataString(Parts(1)))
        Next
        Dim Field = Function(Name As String) If(Query.ContainsKey(Name), Query(Name), String.Empty)

        Dim Command = Field("cmd")
        If Command = "ping" Then
            ' This stub answers every ping with one fixed version string, whereas the real plugin
            ' reports its own version.
            Reply(Stream, 200, "OK", "1.80")
        ElseIf Command = "getdata" AndAlso Field("item") = "customcollections" Then
            Reply(Stream, 200, "OK", New XElement("CustomCollections", Collection.Element("CustomCollections").Elements("Collection")).ToString)
        ElseIf Command = "run" Then
            Dim Failure = RunFile(Field("file"))
            If Failure Is Nothing Then Reply(Stream, 200, "OK", String.Empty) Else Reply(Stream, 500, Failure, String.Empty)
        ElseIf Command = "triggermenu" AndAlso Field("menuitem") = "exit dvd profiler" Then
            Reply(Stream, 200, "OK", String.Empty)
            Console.WriteLine("Exiting.")
            Return False
        Else
            Reply(Stream, 400, $"Unknown request {Request}", String.Empty)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Carries out each line of the command file; returns what failed, or Nothing.
    ''' </summary>
    Private Function RunFile(CommandFile As String) As String
        If Not File.Exists(CommandFile) Then Return $"Command file {CommandFile} not found"
        ' Nothing until a CollectionType line selects titles.
        Dim Selected As List(Of XElement) = Nothing

        For Each Line In File.ReadAllLines(CommandFile).Select(Function(L) L.Trim).Where(Function(L) L <> String.Empty)
            Dim Word = Line.Split(" "c)(0)
            Dim Argument = Unquote(Line.Substring(Word.Length))
            Try
                Select Case Word
                    Case "CollectionType" : Selected = Collection.Elements("DVD").Where(Function(T) Argument = "All" OrElse T.@CollectionType = Argument).ToList
                    Case "ClearAllFilters" ' The stand-in keeps no filters.
                    Case "ExportXMLFiltered" : Export(If(Selected, Collection.Elements("DVD")), Argument)
                    Case "ExportXMLFlagged" : Export(Collection.Elements("DVD").Where(Function(T) T.@Flagged = "True"), Argument)
                    Case "DVDProfilerOnlineSync"
                        If Argument <> "Upload" Then Return $"Unknown line {Line}"
                        ' In this stub an upload only prints the title count to the console, and
                        ' nothing is sent anywhere, unlike a real online sync.
                        Console.WriteLine($"Uploaded {Collection.Elements("DVD").Count} titles to DVD Profiler Online.")
                    Case "Backup" : Collection.Save(Argument)
                    Case Else : Return $"Unknown line {Line}"
                End Select
            Catch ex As Exception
                Return $"Could not carry out {Line}: {ex.Message}"
            End Try
        Next
        Return Nothing
    End Function

    Private Sub Export(Titles As IEnumerable(Of XElement), FileName As String)
        Dim Export As New XElement("Collection", Titles.Select(Function(T) New XElement("DVD", New XElement("Title", T.@Title), New XElement("CollectionType", T.@CollectionType))))
        Call New XDocument(Export).Save(FileName)
    End Sub

    Private Function Unquote(Value As String) As String
        Return If(Value, String.Empty).Trim.Trim(""""c)
    End Function

    Private Sub Reply(Stream As Stream, Code As Integer, Reason As String, Body As String)
        Dim Bytes = Text.Encoding.UTF8.GetBytes(Body)
        Dim Head = Text.Encoding.UTF8.GetBytes($"HTTP/1.1 {Code} {Reason.Replace(vbCr, " ").Replace(vbLf, " ")}{vbCrLf}" &
                                              $"Content-Length: {Bytes.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}")
        Stream.Write(Head, 0, Head.Length)
        Stream.Write(Bytes, 0, Bytes.Length)
    End Sub
End Module
