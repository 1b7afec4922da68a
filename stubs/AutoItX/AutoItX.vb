' Stand-in for the AutoItX library (namespace AutoIt), with only the members that DvdpScheduler3
' calls. There is no window system to watch here, so WinWaitActive does not wait.
Namespace AutoIt
    Public Class AutoItX
        Public Shared Sub Sleep(Milliseconds As Integer)
            System.Threading.Thread.Sleep(Milliseconds)
        End Sub

        ''' <summary>
        ''' Plain stand-in: reports the window as active at once (1 = found).
        ''' </summary>
        Public Shared Function WinWaitActive(Title As String, Optional Text As String = "", Optional Timeout As Integer = 0) As Integer
            Return 1
        End Function
    End Class
End Namespace
