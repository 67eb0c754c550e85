' Chooses the picture a launch button shows and converts it to a WPF BitmapSource. SetImage is the
' entry point: special commands get a built-in resource icon, and web addresses are mapped to the
' registered browser's executable. Files get their shell-associated icon through GetSysIcon,
' folders get a folder icon, and anything that cannot be found falls back to SetSpecialImage.
' Errors other than a missing file go to clsError.ShowError and leave the button's image as it
' was.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Windows.Interop
Imports System.Drawing
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Xaml

Public Class clsIcon
    Public TEST As Boolean

    ''' <summary>
    ''' Returns Nothing when extraction fails both on the original path and on the temp copy.
    ''' </summary>
    Private Shared Function GetSysIcon(ByVal FileName As String) As Icon
        Dim ico As Icon = Nothing
        Try
            ico = Icon.ExtractAssociatedIcon(FileName)
        Catch ex As ArgumentException
            'Fix for Win7 bug when file is on a network share.
            Try
                Dim tempDir As String = Path.GetTempPath()
                Dim sysfile As String = Path.GetFileName(FileName)
                ' GetTempPath ends with a directory separator, so plain joining works; for example
                ' \\server\share\tool.exe becomes the temp folder followed by tool.exe.
                Dim newFile As String = String.Format("{0}{1}", tempDir, sysfile)
                ' An existing temp file with the same name is reused rather than overwritten, so
                ' two different files that share a name both show the icon of whichever was copied
                ' first.
                If Not File.Exists(newFile) Then
                    File.Copy(FileName, newFile)
                End If
                ico = Icon.ExtractAssociatedIcon(newFile)
            Catch ex1 As Exception
                clsError.ShowError(ex1)
            End Try
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ico
    End Function

    Friend Shared Sub SetImage(ByVal NameString As String, ByVal LaunchButton As ucLaunchButton)
        Dim Nme As String
        Dim img As Icon

        Try
            ' Any enum value above Undefined marks a built-in command, which has no file to take
            ' an icon from.
            If LaunchButton.SpecialItem > clsSpecialCommands.SpecialItems.Undefined Then
                SetSpecialImage(LaunchButton)
                Exit Sub
            End If
            ' Lower-casing makes the http and https test case-insensitive; the file and folder
            ' checks below are not affected by case on Windows.
            Nme = NameString.ToLower
            If Nme.StartsWith("http:") Or Nme.StartsWith("https:") Then
                'Looks like a web address.  Can't get the icon directly so look up the shell command.
                Dim cmdKey As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("http\shell\open\command")
                If cmdKey IsNot Nothing Then
                    ' The default value is split on double quotes and element 1 is taken, which is
                    ' the text inside the first pair; for example "C:\App\b.exe" -url "%1" gives
                    ' C:\App\b.exe. A value with no quote makes this index fail, and the general
                    ' handler reports it.
                    Nme = CStr(cmdKey.GetValue("")).Split(""""c)(1)
                    cmdKey.Close()
                End If
            End If
            ' An empty name leaves the image untouched.
            If Nme <> String.Empty Then
                If IO.File.Exists(Nme) Then
                    img = GetSysIcon(Nme)
                    ' Using disposes the extracted icon once it has been copied into a
                    ' BitmapSource; a Nothing icon is skipped both by Using and by
                    ' SetImageFromIcon.
                    Using img
                        SetImageFromIcon(img, LaunchButton)
                    End Using
                ElseIf IO.Directory.Exists(Nme) Then
                    img = My.Resources.folder_open
                    LaunchButton.Image = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(img.Handle, _
                                                System.Windows.Int32Rect.Empty, _
                                                BitmapSizeOptions.FromEmptyOptions)
                Else
                    ' Thrown so that the FileNotFoundException handler below shows the fallback
                    ' picture.
                    Throw New FileNotFoundException
                End If
            End If
        Catch ex As FileNotFoundException
            SetSpecialImage(LaunchButton)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Sub SetSpecialImage(ByVal LaunchButton As ucLaunchButton)
        Dim img As Icon

        Try
            ' The stop icon is the default for any value not listed, including Undefined, which is
            ' what a missing file ends up showing.
            img = My.Resources.process_stop_5
            Select Case LaunchButton.SpecialItem
                Case clsSpecialCommands.SpecialItems.AddRemovePrograms
                    img = My.Resources.AddRemove
                Case clsSpecialCommands.SpecialItems.Hibernate
                    img = My.Resources.hibernate
                Case clsSpecialCommands.SpecialItems.LockWorkstation
                    img = My.Resources.lock_screen
                Case clsSpecialCommands.SpecialItems.Logoff
                    img = My.Resources.log_out
                Case clsSpecialCommands.SpecialItems.OpenControlPanel
                    img = My.Resources.Control
                Case clsSpecialCommands.SpecialItems.Restart
                    img = My.Resources.restart
                Case clsSpecialCommands.SpecialItems.Shutdown
                    img = My.Resources.shutdown
                Case clsSpecialCommands.SpecialItems.Standby
                    img = My.Resources.standby
            End Select
            ' Int32Rect.Empty converts the whole icon, and the empty size options leave its size
            ' unchanged.
            LaunchButton.Image = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(img.Handle, _
                                                                     System.Windows.Int32Rect.Empty, _
                                                                     BitmapSizeOptions.FromEmptyOptions)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Friend Shared Sub SetImageFromIcon(ByVal ico As Icon, ByVal LaunchButton As ucLaunchButton)
        Try
            ' A Nothing icon leaves the current image in place.
            If ico IsNot Nothing Then
                LaunchButton.Image = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(ico.Handle, _
                                                                         System.Windows.Int32Rect.Empty, _
                                                                         BitmapSizeOptions.FromEmptyOptions)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Structure AlternateIcon
        Public path As String
        Public iconNumber As Integer
    End Structure

End Class
