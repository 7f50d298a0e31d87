Public Class winAbout

#Region "user-interface routines"

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnOK.Click

        Me.Close()

    End Sub

    Private Sub hlink_RequestNavigate(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs) Handles hlink.RequestNavigate

        Try
            ' On the .NET Framework, starting a process from a URL hands it to the shell, which
            ' opens the user's default browser. Handled is set only once that launch succeeds.
            Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo(e.Uri.AbsoluteUri))
            e.Handled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

#End Region
#Region "support routines"

    Private Sub winAbout_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try

            ' The executable's last write time is shown as the build date next to the version
            ' number.
            Dim fileDate As Date = New IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).LastWriteTime
            txtProgram.Text = My.Application.Info.ProductName
            With My.Application.Info.Version
                txtVersion.Text = String.Format("Version {0}.{1}.{2} {3}", .Major, .Minor, .Build, fileDate.ToShortDateString)
            End With
            txtCopyright.Text = My.Application.Info.Copyright

            'check for an update
            Dim version As String
            version = clsUpdate.CheckUpdate()
            ' An empty string from CheckUpdate means no newer version. Any other value is the
            ' version shown.
            If version = String.Empty Then

                'this is the current version
                brdCurrent.Visibility = Windows.Visibility.Visible

            Else

                'show the update version
                brdNewVersion.Visibility = Windows.Visibility.Visible
                txtNewVer.Text = String.Format("Version {0} is available.", version)

            End If


        Catch ex As Exception
            ' If the update check fails, the fields filled above are still shown and neither
            ' status border becomes visible.
            clsError.ShowError(ex)
        End Try

    End Sub
#End Region

End Class
