' On load, fills the about window from application info and shows either a current-version or a
' new-version border, depending on what clsUpdate returns; the hyperlink opens its address and OK
' closes the window.
Imports System.IO
Imports System.Reflection

Partial Public Class winAbout

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub hlink_RequestNavigate(sender As Object, e As System.Windows.Navigation.RequestNavigateEventArgs) Handles hlink.RequestNavigate
        Try
            ' Handled is set only after a successful start; on failure the error is reported
            ' instead.
            Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
            e.Handled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The date shown comes from the assembly file's last write time, not from the version
            ' number.
            Dim dteModified As Date = New IO.FileInfo(Reflection.Assembly.GetExecutingAssembly.Location).LastWriteTime

            txtProgram.Text = My.Application.Info.ProductName

            With My.Application.Info.Version
                txtVersion.Text = String.Format("Version {0}.{1}.{2} {3}", .Major, .Minor, .Build, dteModified.ToShortDateString)
            End With

            txtCopyright.Text = My.Application.Info.Copyright
            Dim sVerText As String = clsUpdate.CheckUpdate()

            ' VB string equality treats Nothing as empty, so a Nothing result also shows the
            ' current-version border.
            If sVerText = String.Empty Then
                brdCurrent.Visibility = Visibility.Visible
            Else
                brdNewVersion.Visibility = Visibility.Visible
                txtNewVer.Text = String.Format("Version {0} is available.", sVerText)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
