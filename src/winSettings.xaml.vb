''' <summary>
''' Where the HTTPJolie plugin listens: clsSettings.IpAddress and PortNum.
''' </summary>
Partial Public Class winSettings

    ''' <summary>
    ''' Fills the boxes from the current settings each time the window loads.
    ''' </summary>
    Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtIpAddress.Text = clsSettings.IpAddress
        txtPortNum.Text = clsSettings.PortNum.ToString
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            Dim Port As Integer
            ' The port is checked before anything is assigned, so a refused value such as 0, 70000
            ' or abc leaves both settings unchanged and the window open.
            If Not Integer.TryParse(txtPortNum.Text, Port) OrElse Port < 1 OrElse Port > 65535 Then
                MessageBox.Show("The port must be a whole number from 1 to 65535.", "DvdpScheduler", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            ' Both values are assigned before Save, and the window closes only once the save has
            ' returned without an exception.
            clsSettings.IpAddress = txtIpAddress.Text.Trim
            clsSettings.PortNum = Port
            clsSettings.Save()
            Me.Close()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
