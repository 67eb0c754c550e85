' Edits the settings of a single launch button in a modal dialog. The constructor stores the
' button and whether it is a special item. On load the button's values are copied into the
' controls, and OK copies them back and closes with a True result. For special items the
' file-related panel is collapsed, so only the description and icon are edited. The icon choice is
' written to the button at once, apart from OK or Cancel.
Imports NorriTra

''' <summary>
''' Interaction logic for winProperties.xaml
''' </summary>
Public Class winProperties
    Private button As ucLaunchButton
    ''' <summary>
    ''' When True, only the description and icon are read and written, and the file, arguments,
    ''' folder, style and option fields are left alone.
    ''' </summary>
    Private IsSpecialItem As Boolean
    Public Sub New(LaunchButton As ucLaunchButton, Special As Boolean)
        InitializeComponent()
        button = LaunchButton
        IsSpecialItem = Special
    End Sub

    Private Sub winProperties_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            With button
                If IsSpecialItem Then
                    spNotSpecial.Visibility = Visibility.Collapsed
                Else
                    ' Setting both the selected and the initial file opens the picker at the
                    ' current file.
                    ffFileName.SelectedFile = .FileName
                    ffFileName.InitialFile = .FileName
                    txtArguments.Text = .CommandLineArguments
                    pfStartup.SelectedPath = .StartupFolder
                    ' For non-UWP items, an empty startup folder falls back to the file's
                    ' directory, so C:\Apps\tool.exe starts the folder picker at C:\Apps.
                    If Not button.IsUWP Then
                        If .StartupFolder = String.Empty Then
                            pfStartup.InitialPath = IO.Path.GetDirectoryName(.FileName)
                        Else
                            pfStartup.InitialPath = .StartupFolder
                        End If
                    End If
                    chkDoubleRun.IsChecked = .PreventDoubleRun
                    chkAdmin.IsChecked = .RunAsAdministrator
                    ' The extension test is case-insensitive, so notes.TXT enables the use-program
                    ' picker and app.EXE does not.
                    If Not .FileName.ToLower.EndsWith(".exe") Then
                        ffUseProgram.IsEnabled = True
                        ffUseProgram.SelectedFile = .UseProgram
                        ffUseProgram.InitialFile = .UseProgram
                    End If
                    ' Any style other than Minimized or Maximized, such as Hidden, shows as
                    ' Normal.
                    Select Case .WinStyle
                        Case ProcessWindowStyle.Minimized
                            rboMinmized.IsChecked = True
                        Case ProcessWindowStyle.Maximized
                            rboMaximized.IsChecked = True
                        Case Else
                            rboNormal.IsChecked = True
                    End Select
                End If
                ' This runs for special items too, so a UWP item always shows double-run unchecked
                ' and disabled.
                If button.IsUWP Then
                    chkDoubleRun.IsChecked = False
                    chkDoubleRun.IsEnabled = False
                    lblDoubleRun.Width = chkDoubleRun.Width
                End If
                txtDescription.Text = .Description
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            With button
                ' A special item's hidden panel was never loaded, so its values are not written.
                If Not IsSpecialItem Then
                    .FileName = ffFileName.SelectedFile
                    .CommandLineArguments = txtArguments.Text
                    .StartupFolder = pfStartup.SelectedPath
                    .PreventDoubleRun = chkDoubleRun.IsChecked
                    .RunAsAdministrator = chkAdmin.IsChecked
                End If
                .Description = txtDescription.Text
                ' The tooltip is refreshed here so that it matches the new description.
                .btnLaunch.ToolTip = .Description
                If Not IsSpecialItem Then
                    .UseProgram = ffUseProgram.SelectedFile
                    ' Minimized is checked before Maximized, and Normal is the fallback, which
                    ' mirrors the mapping used on load.
                    If rboMinmized.IsChecked Then
                        .WinStyle = ProcessWindowStyle.Minimized
                    ElseIf rboMaximized.IsChecked Then
                        .WinStyle = ProcessWindowStyle.Maximized
                    Else
                        .WinStyle = ProcessWindowStyle.Normal
                    End If
                End If
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        ' This runs even after an error has been shown, so the caller still gets True.
        DialogResult = True
    End Sub

    Private Sub ffUseProgram_SelectionCancelled(Sender As Object) Handles ffUseProgram.SelectionCancelled
        ' Cancelling the picker clears the selection, so OK writes an empty UseProgram.
        ffUseProgram.SelectedFile = String.Empty
    End Sub

    Private Sub btnIcon_Click(sender As Object, e As RoutedEventArgs) Handles btnIcon.Click
        Try
            Dim iconPick As New winIcon
            Dim altIcon As New clsIcon.AlternateIcon
            ' Cancelling the icon picker resets the alternate icon to an empty path and index 0.
            If iconPick.ShowDialog Then
                altIcon.path = iconPick.SelectedFile
                altIcon.iconNumber = iconPick.SelectedIconNo
            Else
                altIcon.path = String.Empty
                altIcon.iconNumber = 0
            End If
            ' The icon is applied at once, so a later Cancel on this dialog does not undo it.
            button.AltIcon = altIcon
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
