Public Class clsError
   ''' <summary>
   ''' Shows an unexpected error to the user.
   ''' </summary>
   Public Shared Sub ShowError(ex As Exception)
      MessageBox.Show(ex.Message, "DvdpScheduler", MessageBoxButton.OK, MessageBoxImage.Error)
   End Sub
End Class
