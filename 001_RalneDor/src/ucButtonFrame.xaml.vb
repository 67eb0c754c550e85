' Holds one tab's row of launch buttons and turns anything dropped on it into a new button.
' ButtonDrop routes a dropped file, folder, shortcut, .url file or text URL to HandleDroppedFile
' or HandleDroppedUrl. Those read shortcut data through GetDataFromShortcut and CheckPath, fill a
' new ucLaunchButton, wire its events with SetLaunchButtonHandlers and append it to wrpButtons.
' Buttons dragged within the row are reordered by MoveItem, and a button's MoveToTab event hands
' it to another tab's frame found through the shared TabControl. LoadXML and SaveXML convert the
' row to and from LaunchItem XML in child order, and drops, loads, moves and deletes set
' clsCommon.IsDirty.
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class ucButtonFrame

    ''' <summary>
    ''' Name of the tab this frame sits in, shown to winMoveToTab as the current tab; TabRenamed
    ''' keeps it in step with the header.
    ''' </summary>
    Private m_name As String
    ''' <summary>
    ''' Tab control holding every tab; MoveToTab reads each header's TabName from it and uses a
    ''' tab's Content as the target frame.
    ''' </summary>
    Private m_tcMain As TabControl

    ''' <summary>
    ''' Only stores the tab name and tab control; the frame does not add itself to tcMain.
    ''' </summary>
    Public Sub New(Name As String, tcMain As TabControl)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_name = Name
        m_tcMain = tcMain
    End Sub

    ''' <summary>
    ''' Only m_name changes here, and m_name is what the move dialog later shows as this frame's
    ''' tab.
    ''' </summary>
    Friend Sub TabRenamed(NewName As String)
        m_name = NewName
    End Sub

    ''' <summary>
    ''' Returns a usable path. If it contains " (x86)" and no file exists there, but the same path
    ''' without " (x86)" does exist, the shorter one is used, so C:\Program Files (x86)\App\app.exe
    ''' becomes C:\Program Files\App\app.exe when only that one exists. On an exception the error is
    ''' shown and whatever sRet holds so far is returned.
    ''' </summary>
    Private Function CheckPath(Path As String) As String
        Dim sRet As String = Path
        Try
            If Path.Contains(" (x86)") Then
                If Not IO.File.Exists(Path) Then
                    Dim test As String = Path.Replace(" (x86)", String.Empty)
                    If IO.File.Exists(test) Then
                        sRet = test
                    End If
                End If
            End If
            ' Tokens are matched regardless of case, and when one is replaced the rest of the
            ' returned path comes back lower-cased, while the inserted folder path keeps its case.
            If sRet.ToLower.Contains("%programfiles%") Then
                sRet = sRet.ToLower.Replace("%programfiles%", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles))
            End If
            If sRet.ToLower.Contains("%programfiles(x86)%") Then
                sRet = sRet.ToLower.Replace("%programfiles(x86)%", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86))
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' Reads a .lnk or .url file through the late-bound WScript.Shell COM object and copies its
    ''' target, folder, arguments, description and icon into LaunchButton. It returns True on
    ''' success, and False after showing the error.
    ''' </summary>
    Private Function GetDataFromShortcut(FileName As String, LaunchButton As ucLaunchButton) As Boolean
        Try
            Dim Shell = CreateObject("WScript.Shell")
            Dim MyShortcut As Object = Shell.CreateShortcut(FileName)
            Dim TargetPath As String = CheckPath(MyShortcut.TargetPath)
            'This checking is for UWP apps pinned to the Taskbar
            If TargetPath = String.Empty AndAlso FileName.EndsWith(".lnk") Then
                'So, we need to find the app name in the shortcut
                'Instead of an icon
                Dim pinnedFileName As String = IO.Path.GetFileName(FileName)
                ' The pinned shortcut is copied into a per-user folder under ApplicationData and
                ' the button launches that copy through UseProgram; an earlier copy with the same
                ' file name is overwritten.
                Dim targetDirectory As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                                                                "Example Vendor\RalneDor")
                If Not IO.Directory.Exists(targetDirectory) Then
                    IO.Directory.CreateDirectory(targetDirectory)
                End If
                Dim copyFileName As String = IO.Path.Combine(targetDirectory, pinnedFileName)
                Dim ReplaceFile As Boolean = True
                IO.File.Copy(FileName, copyFileName, ReplaceFile)
                LaunchButton.UseProgram = copyFileName
                LaunchButton.IsUWP = True
                ' HandleDroppedFile later sets PreventDoubleRun back to the settings default for
                ' UWP buttons.
                LaunchButton.PreventDoubleRun = False
                Return True
            End If

            ' This branch is reached for every shortcut with a target, including .url files, whose
            ' target is the address.
            LaunchButton.FileName = TargetPath
            If FileName.ToLower.EndsWith(".lnk") Then
                LaunchButton.StartupFolder = MyShortcut.WorkingDirectory
                LaunchButton.CommandLineArguments = MyShortcut.Arguments

                Dim Description As String = MyShortcut.Description
                If Description = String.Empty Then
                    Description = IO.Path.GetFileNameWithoutExtension(FileName)
                End If
                ' A description such as "Notepad.exe - Shortcut" becomes "Notepad".
                If Description.EndsWith(".exe - Shortcut") Then
                    Description = Description.Substring(0, Description.Length - ".exe - Shortcut".Length)
                End If
                LaunchButton.Description = Description
                LaunchButton.btnLaunch.ToolTip = Description
                LaunchButton.PreventDoubleRun = clsSettings.DefaultToNoDoubleRun

                ' IconLocation has the form path,index, so "C:\x\app.exe,0" keeps only
                ' "C:\x\app.exe"; when it is empty the icon comes from the target instead.
                Dim iconLocString As String = MyShortcut.IconLocation
                If iconLocString IsNot Nothing AndAlso Not iconLocString = String.Empty Then
                    iconLocString = iconLocString.Split(","c)(0)
                End If
                If iconLocString IsNot Nothing AndAlso Not iconLocString = String.Empty Then
                    clsIcon.SetImage(CheckPath(iconLocString), LaunchButton)
                Else
                    clsIcon.SetImage(CheckPath(TargetPath), LaunchButton)
                End If
            Else
                ' Files other than .lnk, such as .url files, get a description only; no working
                ' folder, arguments or icon are read.
                LaunchButton.Description = IO.Path.GetFileNameWithoutExtension(TargetPath)
                LaunchButton.PreventDoubleRun = clsSettings.DefaultToNoDoubleRun
            End If
            Return True
        Catch ex As Exception
            clsError.ShowError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The extension is lower-cased before comparing, so .LNK and .URL count too. A False result
    ''' means the shortcut could not be read, and ButtonDrop then shows winNoLink.
    ''' </summary>
    Friend Function HandleDroppedFile(Filename As String) As Boolean
        Try
            Dim lb As New RalneDor.ucLaunchButton
            Dim ext As String = IO.Path.GetExtension(Filename).ToLower
            If ext = ".lnk" Or ext = ".url" Then
                If Not GetDataFromShortcut(Filename, lb) Then
                    Return False
                End If
                ' For UWP the button has no file, and its description is the shortcut name up to
                ' the first hyphen: "Calculator-1.lnk" gives "Calculator". The icon is taken from
                ' the dropped shortcut itself.
                If lb.IsUWP Then
                    lb.FileName = String.Empty
                    lb.Description = IO.Path.GetFileNameWithoutExtension(Filename).Split("-"c)(0)
                    lb.PreventDoubleRun = clsSettings.DefaultToNoDoubleRun
                    lb.btnLaunch.ToolTip = lb.Description
                    clsIcon.SetImage(Filename, lb)
                End If
            Else
                ' Any other path, folders included, is launched directly and named after its last
                ' path part.
                lb.FileName = Filename
                lb.Description = IO.Path.GetFileNameWithoutExtension(Filename)
                lb.PreventDoubleRun = clsSettings.DefaultToNoDoubleRun
                lb.btnLaunch.ToolTip = lb.Description
                clsIcon.SetImage(Filename, lb)
            End If
            ' A folder's icon is replaced by explorer.exe's icon from the Windows folder.
            If System.IO.Directory.Exists(Filename) Then
                clsIcon.SetImage(Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\explorer.exe", lb)
            End If
            ' Events are wired before the button joins the row, so dragging, dropping, deleting
            ' and moving work at once.
            SetLaunchButtonHandlers(lb)
            wrpButtons.Children.Add(lb)
            clsCommon.IsDirty = True

            Return True
        Catch ex As Exception
            clsError.ShowError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles dropped .url files and absolute text URLs alike. Description and tooltip are both
    ''' the resolved target, and nothing is added when the .url file cannot be read.
    ''' </summary>
    Private Sub HandleDroppedUrl(DroppedUrl As String)
        Try
            Dim FileName As String = DroppedUrl
            Dim lb As New ucLaunchButton

            If DroppedUrl.ToLower.EndsWith(".url") Then
                If Not GetDataFromShortcut(DroppedUrl, lb) Then Exit Sub
                FileName = lb.FileName
            Else
                lb.FileName = FileName
            End If
            lb.Description = lb.FileName
            lb.ToolTip = lb.Description
            clsIcon.SetImage(FileName, lb)
            SetLaunchButtonHandlers(lb)
            wrpButtons.Children.Add(lb)
            clsCommon.IsDirty = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each LaunchItem child becomes a button appended after any existing ones, in document order.
    ''' IsDirty is set once per item, so loading a non-empty tab marks the data changed.
    ''' </summary>
    Friend Sub LoadXML(XMLdata As Xml.XmlNode)
        Try
            Dim nodes As Xml.XmlNodeList = XMLdata.SelectNodes("LaunchItem")
            For Each data As Xml.XmlNode In nodes
                Dim lb As New ucLaunchButton
                lb.LoadXML(data)
                SetLaunchButtonHandlers(lb)
                wrpButtons.Children.Add(lb)
                clsCommon.IsDirty = True
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one line per button in current row order. Every child of wrpButtons is cast to
    ''' ucLaunchButton, so any other child raises an error, and the text gathered so far is
    ''' returned.
    ''' </summary>
    Friend Function SaveXML() As String
        Dim sb As New StringBuilder
        Try
            For Each Item As ucLaunchButton In wrpButtons.Children
                sb.AppendLine(Item.SaveXML)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Matches by reference and returns -1 when Item is not in the row.
    ''' </summary>
    Private Function FindPosition(Item As ucLaunchButton) As Integer
        Dim iFound As Integer = -1
        Try
            For i = 0 To wrpButtons.Children.Count - 1
                If wrpButtons.Children(i) Is Item Then
                    iFound = i
                    Exit For
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return iFound
    End Function

    Private Sub MoveItem(FromItem As ucLaunchButton, ToItem As ucLaunchButton)
        Try
            ' A button dropped on itself stays where it is.
            If FromItem Is ToItem Then Return
            ' Removing first makes the position of ToItem count without FromItem, so FromItem
            ' lands just after ToItem. If ToItem is not found, newPos is 0 and FromItem goes to
            ' the front.
            wrpButtons.Children.Remove(FromItem)
            Dim newPos As Integer = FindPosition(ToItem) + 1
            ' With A,B,C, dropping A on C removes A to leave B,C; FindPosition(C)=1 and newPos 2
            ' equals Count, so A is appended, giving B,C,A. Dropping C on A gives newPos 1, which
            ' is inserted, giving A,C,B.
            If newPos < wrpButtons.Children.Count Then
                wrpButtons.Children.Insert(newPos, FromItem)
            Else
                wrpButtons.Children.Add(FromItem)
            End If
            clsCommon.IsDirty = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Used by MoveToTab on the target frame and leaves IsDirty alone; the source frame's
    ''' DeleteButton has already set it.
    ''' </summary>
    Friend Sub AddButton(lb As ucLaunchButton)
        Try
            SetLaunchButtonHandlers(lb)
            wrpButtons.Children.Add(lb)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the frame's own Drop and every button's DroppedOn. Checks run in a fixed order:
    ''' files first, then text, then an internal button on a button, then an internal button on the
    ''' frame.
    ''' </summary>
    Friend Sub ButtonDrop(Sender As Object, e As System.Windows.DragEventArgs)
        Try
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim FileList As String() = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
                If FileList.Count = 1 Then
                    If FileList(0).ToLower.EndsWith(".url") Then
                        HandleDroppedUrl(FileList(0))
                    Else
                        ' HandleDroppedFile has already shown any error before this notice
                        ' appears.
                        If Not HandleDroppedFile(FileList(0)) Then
                            Dim win As New winNoLink
                            win.ShowDialog()
                        End If
                    End If
                Else
                    MessageBox.Show("You can only drop one file")
                End If
                e.Handled = True
            ElseIf e.Data.GetDataPresent(DataFormats.Text) Then
                ' Text that is not a well-formed absolute URI is ignored, but the drop still
                ' counts as handled.
                Dim url As String = CType(e.Data.GetData(DataFormats.StringFormat), String)
                If Uri.IsWellFormedUriString(url, UriKind.Absolute) Then
                    HandleDroppedUrl(url)
                End If
                e.Handled = True
            ElseIf TypeOf Sender Is ucLaunchButton Then
                ' MouseDrag passes the button itself as drag data, which WPF stores under the
                ' type's full name, so this format string must match that name.
                If e.Data.GetDataPresent("RalneDor.ucLaunchButton") Then
                    Dim FromItem As ucLaunchButton = e.Data.GetData("RalneDor.ucLaunchButton")
                    Dim ToItem As ucLaunchButton = DirectCast(Sender, ucLaunchButton)
                    MoveItem(FromItem, ToItem)
                    e.Handled = True
                End If
            ElseIf TypeOf Sender Is ucButtonFrame AndAlso
                e.Data.GetDataPresent("RalneDor.ucLaunchButton") Then
                ' A button dropped on empty frame space moves to the end of the row.
                Dim DroppedItem As ucLaunchButton = e.Data.GetData("RalneDor.ucLaunchButton")
                wrpButtons.Children.Remove(DroppedItem)
                wrpButtons.Children.Add(DroppedItem)
                clsCommon.IsDirty = True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each call adds another subscription, so a button wired twice would raise every event twice;
    ''' MoveToTab removes these handlers before the target frame adds its own.
    ''' </summary>
    Friend Sub SetLaunchButtonHandlers(lb As ucLaunchButton)
        Try
            AddHandler lb.MyMouseMove, AddressOf MouseDrag
            AddHandler lb.DroppedOn, AddressOf ButtonDrop
            AddHandler lb.Delete, AddressOf DeleteButton
            AddHandler lb.MoveToTab, AddressOf MoveToTab
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only removes the button from the row; its event handlers stay attached.
    ''' </summary>
    Private Sub DeleteButton(Sender As Object, e As Object)
        Try
            Dim lb As ucLaunchButton = DirectCast(Sender, ucLaunchButton)
            wrpButtons.Children.Remove(lb)
            clsCommon.IsDirty = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads TabName late-bound from each header, so every tab header must expose that member; the
    ''' names come back in tab order.
    ''' </summary>
    Private Function GetTabList() As List(Of String)
        Dim sl As New List(Of String)
        Try
            For Each ti As TabItem In m_tcMain.Items
                Dim TabName As String = ti.Header.TabName
                sl.Add(TabName)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return sl
    End Function

    ''' <summary>
    ''' DoDragDrop blocks until the drop ends, and the button is both source and data so that
    ''' ButtonDrop can take it back out.
    ''' </summary>
    Private Sub MouseDrag(sender As Object, e As System.Windows.Input.MouseEventArgs)
        Try
            Dim lb As ucLaunchButton = DirectCast(sender, ucLaunchButton)
            If lb IsNot Nothing Then
                System.Windows.DragDrop.DoDragDrop(lb, lb, DragDropEffects.All)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks which tab to move a button to and moves it there, but only when more than one tab
    ''' exists. The dialog receives the button's description, this tab's name and every tab name.
    ''' </summary>
    Private Sub MoveToTab(Sender As Object, e As Object)
        Try
            Dim sl As List(Of String) = GetTabList()
            If sl.Count > 1 Then
                Dim lb As ucLaunchButton = CType(Sender, ucLaunchButton)
                Dim win As New winMoveToTab(lb.Description, m_name, sl)
                Dim sSelected As String = Nothing
                If win.ShowDialog Then
                    sSelected = win.SelectedTab
                End If
                If sSelected IsNot Nothing Then
                    Dim Selected As TabItem = Nothing
                    ' The loop does not stop at a match, so with duplicate tab names the last
                    ' match wins.
                    For i = 0 To m_tcMain.Items.Count - 1
                        Dim ti As TabItem = m_tcMain.Items(i)
                        If ti.Header.TabName = sSelected Then
                            Selected = ti
                        End If
                    Next
                    If Selected IsNot Nothing Then
                        ' Unhooking first means the button's events reach only the frame it moves
                        ' to.
                        RemoveHandler lb.MyMouseMove, AddressOf MouseDrag
                        RemoveHandler lb.DroppedOn, AddressOf ButtonDrop
                        RemoveHandler lb.Delete, AddressOf DeleteButton
                        RemoveHandler lb.MoveToTab, AddressOf MoveToTab
                        DeleteButton(lb, Nothing)
                        ' The target tab's Content must be a ucButtonFrame, and selecting the tab
                        ' shows the moved button.
                        Dim cf As ucButtonFrame = CType(Selected.Content, ucButtonFrame)
                        cf.AddButton(lb)
                        Selected.IsSelected = True
                    End If
                End If
            Else
                MessageBox.Show("You only have one tab" & vbCrLf &
                                "so there's nowhere to move it!", "RalneDor", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drops on the frame itself arrive here with the frame as sender, which reaches the frame
    ''' branch in ButtonDrop.
    ''' </summary>
    Private Sub ucButtonFrame_Drop(sender As Object, e As System.Windows.DragEventArgs) Handles Me.Drop
        ButtonDrop(sender, e)
    End Sub

End Class
