Imports System.Windows
Imports System.Windows.Navigation
Imports File = System.IO.File
Imports System.Reflection

Public Class winAbout
    ''' <summary>
    ''' Read only by the Loaded handler for the statistics line, so set both before showing the
    ''' window.
    ''' </summary>
    Friend Property NumTabs As Integer
    Friend Property NumButtons As Integer

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        Close()

    End Sub

    Private Sub hlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs) Handles hlink.RequestNavigate
        Try
            ' Opens the link's absolute URI with the shell's default handler; Handled is set only
            ' if the launch did not throw.
            Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
            e.Handled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try
            ' The date beside the version is the executing assembly file's last write time, not
            ' part of the version number.
            Dim assemblyTime As DateTime = New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).LastWriteTime
            txtProgram.Text = My.Application.Info.ProductName
            With My.Application.Info.Version
                txtVersion.Text = String.Format("Version {0}.{1}.{2} {3}", .Major, .Minor, .Build,
                                                assemblyTime.ToShortDateString)
            End With
            txtCopyright.Text = My.Application.Info.Copyright

            Dim newVer As String = clsUpdate.CheckUpdate()
            ' An empty result from CheckUpdate shows the up-to-date border; any other text is
            ' shown as the available version.
            If newVer = String.Empty Then
                brdCurrent.Visibility = Visibility.Visible
            Else
                brdNewVersion.Visibility = Visibility.Visible
                txtNewVer.Text = String.Format("Version {0} is available.", newVer)
            End If

            txtStats.Text = String.Format("You have {0} tabs with {1} buttons.", NumTabs, NumButtons)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
