''' <summary>
''' Debug output.
''' </summary>
Public Class Bugger
   Public Shared Sub Print(Text As String)
      Debug.Print(Text)
   End Sub
End Class
