' A dialog for picking one icon out of a file. On load it lists the icons in shell32.dll, and the
' browse button can replace them with icons from another file. GetIcons records the file in
' SelectedFile, and PopulateIcons adds one ucIconDisplay for each icon, with the icon's index
' stored in its Tag. Clicking an icon copies that Tag into SelectedIconNo and enables OK. The
' caller reads both public fields after DialogResult is True, and Cancel resets them to an empty
' string and 0.
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.Win32

Public Class winIcon

    ''' <summary>
    ''' Full path of the file the icons came from; it is set even when that file yields no icons.
    ''' </summary>
    Public SelectedFile As String
    Public SelectedIconNo As Integer

    Private Sub btnIcon_Click(sender As Object, e As RoutedEventArgs) Handles btnIcon.Click

        Try

            Dim OpenDlg As New OpenFileDialog

            OpenDlg.Filter = "All icon files|*.exe;*.dll;*.ico|Programs|*.exe|Libraries|*.dll|Icons|*.ico"
            OpenDlg.Title = "Select file with icon"

            If OpenDlg.ShowDialog = True Then
                ' Old icons are removed and OK is disabled before loading, so a selection made in
                ' the previous file cannot be confirmed against the new one.
                Me.wrpIcons.Children.Clear()
                Me.btnOK.IsEnabled = False
                GetIcons(OpenDlg.FileName)
                ' SafeFileName holds only the file name, and GetIcons puts the full path in the
                ' tooltip.
                Me.txtIconFile.Text = OpenDlg.SafeFileName
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub GetIcons(ByVal Filename As String)

        Try

            ' ToLower makes the extension check ignore case, so ".ICO" also takes this branch.
            If Filename.ToLower.EndsWith(".ico") Then

                'IconExtractor technically will handle icon files
                'but has problems with ICO files with a lot of images, so
                'we'll work around it by extracting the icon here.

                Dim SingleIcon As System.Drawing.Icon

                ' This yields a single icon, so an .ico file always shows exactly one entry, with
                ' index 0.
                SingleIcon = System.Drawing.Icon.ExtractAssociatedIcon(Filename)
                Dim Icons() As System.Drawing.Icon = {SingleIcon}
                PopulateIcons(Icons)
                Me.txtIconFile.ToolTip = Filename
                Me.SelectedFile = Filename

            Else

                Dim Extractor As New TsudaKageyu.IconExtractor(Filename)

                Dim Icons() As System.Drawing.Icon = Extractor.GetAllIcons()

                ' With no icons the grid stays empty and OK stays disabled, but SelectedFile is
                ' still set below.
                If Icons.Count = 0 Then
                    MessageBox.Show("No useable icons found", "RalneDor", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Else
                    PopulateIcons(Icons)
                End If

                Me.txtIconFile.ToolTip = Filename
                Me.SelectedFile = Filename

            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub PopulateIcons(ByVal Icons() As System.Drawing.Icon)

        Try

            For n As Integer = 0 To Icons.Count - 1

                Dim SingleIcon As System.Drawing.Icon

                SingleIcon = Icons(n)

                Dim ucDisplay As New ucIconDisplay
                ' Tag is the icon's position in the array, so the third icon gets 2, and that
                ' value becomes SelectedIconNo.
                ucDisplay.Tag = n

                ' Converts the GDI icon handle into a WPF bitmap, and Int32Rect.Empty takes the
                ' whole image.
                ucDisplay.Source = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(
                SingleIcon.Handle,
                System.Windows.Int32Rect.Empty,
                System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())

                AddHandler ucDisplay.MouseDown, AddressOf Icon_MouseDown

                Me.wrpIcons.Children.Add(ucDisplay)

            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub Icon_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Try

            Dim ucDisplay As ucIconDisplay
            ucDisplay = sender

            ' Tag is typed as Object, so it is converted to Integer at run time here.
            Me.SelectedIconNo = ucDisplay.Tag


            ' Every child is cleared first so that only the clicked icon ends up marked as
            ' selected.
            For Each uc As ucIconDisplay In Me.wrpIcons.Children
                uc.IsSelected = False
            Next
            ucDisplay.IsSelected = True
            Me.btnOK.IsEnabled = True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub winIcon_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        Try

            Dim ShellDLLPath As String

            ' Environment.SystemDirectory gives the Windows system folder, so the default source
            ' does not depend on where Windows is installed.
            ShellDLLPath = Environment.SystemDirectory & "\shell32.dll"

            Me.txtIconFile.Text = "shell32.dll"

            Me.txtIconFile.ToolTip = ShellDLLPath

            GetIcons(ShellDLLPath)


        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click

        Try
            ' The fields are cleared so a caller that reads them after Cancel does not pick up a
            ' selection that was never confirmed.
            Me.SelectedFile = String.Empty
            Me.SelectedIconNo = 0
            Me.DialogResult = False

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.DialogResult = True
    End Sub
End Class
