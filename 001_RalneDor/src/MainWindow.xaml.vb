' Keeps a set of tabs, each holding a frame of launch buttons, and stores them as XML in the
' user's application-data folder. On load the window restores its saved position and settings,
' sets up the tray icon, and either reads the XML file or creates one empty tab. Every edit sets
' clsCommon.IsDirty, whose change event updates the title and restarts the autosave timer. Saving
' happens on close, at session end, on the autosave tick, from the menu and before a settings
' reload, and backup and restore use the same XML layout at a path the user picks. Tab headers
' raise their menu events with a TabNum that RenumberTabs keeps equal to the tab's index, and a
' modeless find window drives FindButton, which resumes from the position held in fStruct.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Windows.Threading
Imports RalneDor.clsError
Imports Microsoft.Win32
Imports System.Xml

Class MainWindow

    ''' <summary>
    ''' Resume point for FindButton: the tab to search from and the button index to start at within
    ''' that tab, so repeated finds with the same text move on to the next match.
    ''' </summary>
    Private Structure FindStruct
        Dim TabNum As Integer
        Dim ButtonNum As Integer
    End Structure

    Const cTopKey As String = "Software\Solnovia Ixvaza\RalneDor"
    ''' <summary>
    ''' Holds the window's Top, Left and Width values, written by SaveMyWindowPosition and read back
    ''' by GetMyWindowPosition.
    ''' </summary>
    Const cSettingsKey As String = "Software\Solnovia Ixvaza\RalneDor\Settings"
    Const cFileName As String = "SavedData.xml"
    ''' <summary>
    ''' The Tick handler is attached in MainWindow_Loaded, and the interval, start and stop are
    ''' driven from IsDirtyChanged.
    ''' </summary>
    Dim AutoSaveTimer As New DispatcherTimer
    ''' <summary>
    ''' Default folder for the backup and restore dialogs, created by the backup command if it does
    ''' not exist.
    ''' </summary>
    Dim BackupPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\RalneDor"
    ''' <summary>
    ''' Ends with a backslash, so appending cFileName directly gives the full path of the main data
    ''' file.
    ''' </summary>
    Dim FilePath As String = $"{Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)}\Solnovia Ixvaza\RalneDor\"
    ''' <summary>
    ''' Set before the balloon is first shown, so the tray hint appears only on the first mouse move
    ''' over the icon.
    ''' </summary>
    Dim m_BaloonShown As Boolean = False
    Private WithEvents m_BaloonTimer As New DispatcherTimer
    ''' <summary>
    ''' Not Nothing while the find window is open; FindWindowClosing clears it so the next Find
    ''' creates a new window.
    ''' </summary>
    Private m_FindWindow As winFind
    ''' <summary>
    ''' The last match from FindButton, which ExecuteButton launches. It is cleared at the start of
    ''' every search, so a failed search leaves nothing to launch.
    ''' </summary>
    Private m_FoundButton As ucLaunchButton
    Private WithEvents m_mnuExit As New Forms.ToolStripMenuItem("Exit")
    Private WithEvents m_mnuShow As New Forms.ToolStripMenuItem("Show")
    Private WithEvents m_NotifyIcon As New Forms.NotifyIcon
    Private m_NotifyStrip As New Forms.ContextMenuStrip
    Private fStruct As FindStruct

    ''' <summary>
    ''' Counts tabs and the buttons in each tab's wrap panel for the about box. Every tab's content
    ''' must be a ucButtonFrame, or the cast throws and the error is shown instead.
    ''' </summary>
    Private Sub cmnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles cmnuAbout.Click
        Try
            Dim Tabs As Integer = 0
            Dim Buttons As Integer = 0

            Dim frm As New winAbout
            For Each ti As TabItem In tcMain.Items
                Tabs += 1
                Dim bf As ucButtonFrame = CType(ti.Content, ucButtonFrame)
                Buttons += bf.wrpButtons.Children.Count
            Next
            frm.NumTabs = Tabs
            frm.NumButtons = Buttons

            frm.ShowDialog()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuAddMultiplTabs_Click(sender As Object, e As RoutedEventArgs) Handles cmnuAddMultiplTabs.Click
        Try
            Dim Frm As New winAddTabs
            ' ShowDialog returns a nullable Boolean, and a Nothing result counts as False here, so
            ' only an accepted dialog adds tabs.
            If Frm.ShowDialog Then
                ' Each name goes through the same path as a header's AddNamedTab event. An empty
                ' list adds no tabs.
                For Each s As String In Frm.TabNames
                    Tab_AddNamedTab(Me, s)
                Next
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuAddSpecial_Click(sender As Object, e As RoutedEventArgs) Handles cmnuAddSpecial.Click
        Try
            Dim frm As New winSpecialCommand
            If frm.ShowDialog Then
                Dim nb As New ucLaunchButton
                nb.InitiateSpecialButton(CType(frm.CommandType, clsSpecialCommands.SpecialItems))
                ' The button goes into the selected tab. With no tabs, SelectedIndex is -1 and the
                ' indexer throws, which reaches ShowError.
                Dim tf As ucButtonFrame = CType(CType(tcMain.Items(tcMain.SelectedIndex), TabItem).Content, ucButtonFrame)
                ' The frame's handlers are attached before the button joins the panel, so its
                ' events reach the frame as soon as it is shown.
                tf.SetLaunchButtonHandlers(nb)
                Dim wp As WrapPanel = tf.wrpButtons
                wp.Children.Add(nb)
                clsCommon.IsDirty = True
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuBackup_Click(sender As Object, e As RoutedEventArgs) Handles cmnuBackup.Click
        Try
            If Directory.Exists(BackupPath) = False Then
                Directory.CreateDirectory(BackupPath)
            End If
            Dim dlg As New Microsoft.Win32.SaveFileDialog
            ' Proposes "Backup_" followed by the year, month, day, an underscore, and the hour and
            ' minute in 24-hour form. Two backups in the same minute therefore get the same
            ' suggested name.
            Dim FName As String = "Backup_" & Now.ToString("yyyyMMdd_HHmm")
            With dlg
                .DefaultExt = "xml"
                .FileName = FName
                .InitialDirectory = BackupPath
                .Filter = "xml files|*.xml"
                .FilterIndex = 0
                ' SaveXml with a path also clears IsDirty, so a backup counts as a save of the
                ' current state.
                If .ShowDialog Then SaveXml(.FileName)
            End With
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuExit_Click(sender As Object, e As RoutedEventArgs) Handles cmnuExit.Click
        Me.Close()
    End Sub

    Private Sub cmnuPasteButton_Click(sender As Object, e As RoutedEventArgs) Handles cmnuPasteButton.Click
        Try
            If clsCommon.CopiedButton IsNot Nothing Then
                Dim bf As ucButtonFrame = CType(CType(tcMain.Items(tcMain.SelectedIndex), TabItem).Content, ucButtonFrame)
                Dim wp As WrapPanel = bf.wrpButtons
                ' The copied button instance itself is moved into this tab. CopiedButton is then
                ' cleared, so a copy can be pasted only once.
                Dim btn As ucLaunchButton = clsCommon.CopiedButton
                bf.SetLaunchButtonHandlers(btn)
                wp.Children.Add(btn)
                clsCommon.CopiedButton = Nothing
                clsCommon.IsDirty = True
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuRestore_Click(sender As Object, e As RoutedEventArgs) Handles cmnuRestore.Click
        Try
            ' Unsaved changes are dropped without saving. After the load, IsDirty is False, so the
            ' restored data reaches the main file only after the next change or a manual save.
            If MessageBox.Show($"This will overwrite your current configuration!{vbCrLf}Are you sure that's what you want?", "RalneDor", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) = MessageBoxResult.No Then Exit Sub
            Dim dlg As New Microsoft.Win32.OpenFileDialog
            With dlg
                .InitialDirectory = BackupPath
                .Filter = "xml files|*.xml"
                .FilterIndex = 0
                If .ShowDialog Then LoadXml(.FileName)
            End With
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuSave_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSave.Click
        SaveXml()
    End Sub

    Private Sub cmnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSettings.Click
        Try
            Dim Frm As New winSettings
            If Frm.ShowDialog Then
                ' The settings are stored first, so a reload below already sees the new values.
                clsSettings.SaveSettings()
                If Frm.ReloadRequired Then
                    ' Pending edits are written to the main file before the tabs are cleared, so
                    ' the reload reads them back instead of losing them.
                    If clsCommon.IsDirty Then SaveXml()
                    tcMain.Items.Clear()
                    LoadXml()
                End If
                Me.FontSize = clsSettings.FontSize
                Const cRunKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
                Dim sKeyName As String = My.Application.Info.ProductName
                Dim sKeyValue As String = My.Application.Info.DirectoryPath & "\" & sKeyName & ".exe"
                Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(cRunKey, True)
                ' The Run value is named after the product and points to the exe in the
                ' application folder. It is deleted only if present, because DeleteValue without
                ' the throw flag raises an error for a missing value.
                If clsSettings.AutoStart Then
                    key.SetValue(sKeyName, sKeyValue)
                Else
                    If key.GetValueNames().Contains(sKeyName) Then key.DeleteValue(sKeyName)
                End If
                key.Close()
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuTopmost_Checked(sender As Object, e As RoutedEventArgs) Handles cmnuTopmost.Checked
        Me.Topmost = True
    End Sub

    Private Sub cmnuTopmost_Unchecked(sender As Object, e As RoutedEventArgs) Handles cmnuTopmost.Unchecked
        Me.Topmost = False
    End Sub

    Private Sub cmnuFind_Click(sender As Object, e As RoutedEventArgs) Handles cmnuFind.Click
        Try
            ' Every Find command restarts the search from the first button of the first tab, even
            ' when the window is already open.
            fStruct.TabNum = 0
            fStruct.ButtonNum = 0
            If m_FindWindow Is Nothing Then
                m_FindWindow = New winFind
                ' The handlers are attached once, when the window is created. A later Find only
                ' focuses the existing window.
                AddHandler m_FindWindow.FindButton, AddressOf FindButton
                AddHandler m_FindWindow.Xecute, AddressOf ExecuteButton
                AddHandler m_FindWindow.IsClosing, AddressOf FindWindowClosing
                m_FindWindow.Topmost = True
                m_FindWindow.Show()
            Else
                m_FindWindow.Focus()
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub ExecuteButton(Sender As Object)
        ' Does nothing when no search has run yet or the last one found nothing.
        If m_FoundButton IsNot Nothing Then m_FoundButton.LaunchMe()
    End Sub

    ''' <summary>
    ''' Text of the current search. A different text restarts from the first tab, and clearing it
    ''' after a miss makes the same text start over.
    ''' </summary>
    Dim FindText As String
    ''' <summary>
    ''' Case-insensitive substring match on each button's Description, scanning tabs from
    ''' fStruct.TabNum and buttons from fStruct.ButtonNum. For example, a match at tab 1, button 3
    ''' stores TabNum 1 and ButtonNum 4, so the next call with the same text continues at button 4
    ''' of tab 1.
    ''' </summary>
    Private Sub FindButton(Sender As Object, Text As String)
        Try
            m_FoundButton = Nothing
            If Text <> FindText Then
                fStruct.TabNum = 0
                fStruct.ButtonNum = 0
                FindText = Text
            End If
            For tabNum As Integer = fStruct.TabNum To tcMain.Items.Count - 1
                Dim bf As ucButtonFrame = CType(CType(tcMain.Items(tabNum), TabItem).Content, ucButtonFrame)
                Dim wp As WrapPanel = bf.wrpButtons
                For btnNum As Integer = fStruct.ButtonNum To wp.Children.Count - 1
                    ' Every child of the panel is taken to be a ucLaunchButton. Any other child
                    ' makes this conversion throw.
                    Dim btn As ucLaunchButton = wp.Children(btnNum)
                    If btn.Description.ToLower.Contains(Text.ToLower) Then
                        tcMain.SelectedIndex = tabNum
                        btn.Found()
                        fStruct.TabNum = tabNum
                        fStruct.ButtonNum = btnNum + 1
                        m_FoundButton = btn
                        Exit Sub
                    End If
                Next
                ' After a tab is finished, the next tab is scanned from its first button. Only the
                ' tab where the search resumes starts part-way through.
                fStruct.ButtonNum = 0
            Next
            ' Clearing FindText means the next call with the same text resets fStruct, so the
            ' search wraps to the start after the message.
            FindText = String.Empty
            MessageBox.Show("Not found", "RalneDor")
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub FindWindowClosing(Sender As Object)
        m_FindWindow = Nothing
    End Sub

    Private Sub m_mnuExit_Click(sender As Object, e As EventArgs) Handles m_mnuExit.Click
        Me.Close()
    End Sub

    Private Sub m_NotifyIcon_MouseClick(sender As Object, e As Forms.MouseEventArgs) Handles m_NotifyIcon.MouseClick
        ' Only the left button restores or raises the window. A right click is left to the icon's
        ' ContextMenuStrip.
        If e.Button = Forms.MouseButtons.Left Then ClickOrShowOnNotifyIcon()
    End Sub

    Private Sub m_NotifyIcon_MouseMove(sender As Object, e As Forms.MouseEventArgs) Handles m_NotifyIcon.MouseMove
        Try
            If Not m_BaloonShown AndAlso Not m_BaloonTimer.IsEnabled Then
                m_BaloonShown = True
                m_BaloonTimer.Interval = New TimeSpan(0, 0, 2)
                m_BaloonTimer.Start()
                m_NotifyIcon.ShowBalloonTip(2000, My.Application.Info.ProductName, "Right click icon for options", Forms.ToolTipIcon.Info)
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a TabItem with a ucGroupTabHeader and a ucButtonFrame, wires the header's events and
    ''' appends it. It returns the last index, which is the new tab's index when the add succeeded.
    ''' </summary>
    Private Function AddNewTab(Name As String) As Integer
        Try
            Dim tab As New TabItem
            Dim th As New ucGroupTabHeader
            Dim tf As New ucButtonFrame(Name, tcMain)
            th.TabName = Name
            AddHandler th.MoveLeft, AddressOf Tab_MoveLeft
            AddHandler th.MoveRight, AddressOf Tab_MoveRight
            AddHandler th.RenameTab, AddressOf Tab_RenameTab
            AddHandler th.DeleteTab, AddressOf Tab_DeleteTab
            AddHandler th.AddNewTab, AddressOf Tab_AddNewTab
            AddHandler th.AddNamedTab, AddressOf Tab_AddNamedTab
            tab.Content = tf
            tab.AllowDrop = True
            ' Taken before the Add, so it equals the index the tab receives. With three existing
            ' tabs, the new header gets TabNum 3.
            th.TabNum = tcMain.Items.Count
            tab.Header = th
            tcMain.Items.Add(tab)
            ' LoadXml calls this for every tab it reads and then clears IsDirty again.
            clsCommon.IsDirty = True
        Catch ex As Exception
            ShowError(ex)
        End Try

        Return tcMain.Items.Count - 1
    End Function

    Private Sub cmnuAddTab_Click(sender As Object, e As RoutedEventArgs) Handles cmnuAddTab.Click
        Tab_AddNewTab()
    End Sub

    Private Sub Tab_AddNamedTab(Sender As Object, Name As String)
        AddNewTab(Name)
    End Sub

    Private Sub Tab_AddNewTab()
        AddNewTab("New tab")
    End Sub

    Private Sub Tab_DeleteTab(Sender As Object, e As Integer)
        Try
            ' The tab is selected first, so the user can see which one the question is about.
            tcMain.SelectedIndex = e
            Dim th As ucGroupTabHeader = CType(CType(tcMain.Items(e), TabItem).Header, ucGroupTabHeader)
            If MessageBox.Show($"Are you sure you want to delete the tab named {th.TabName}{vbCr}" &
                               "and all its contents?", "RalneDor",
                               MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                tcMain.Items.RemoveAt(e)
                ' Later tabs shift down by one. Deleting index 1 of four tabs turns the old
                ' indexes 2 and 3 into 1 and 2, and their headers must report the new values.
                RenumberTabs()
                clsCommon.IsDirty = True
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub Tab_MoveLeft(Sender As Object, e As Integer)
        Try
            ' The first tab cannot move left. Otherwise it is removed and reinserted one place
            ' earlier, which swaps it with its neighbour.
            If e > 0 Then
                Dim tab As TabItem = tcMain.Items(e)
                Dim newIndex As Integer = e - 1
                tcMain.Items.RemoveAt(e)
                tcMain.Items.Insert(newIndex, tab)
                RenumberTabs()
                ' The removal changes the selection, so the moved tab is selected again at its new
                ' index.
                tcMain.SelectedIndex = newIndex
                clsCommon.IsDirty = True
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub Tab_MoveRight(Sender As Object, e As Integer)
        Try
            ' The last tab cannot move right.
            If tcMain.Items.Count - 1 > e Then
                Dim tab As TabItem = tcMain.Items(e)
                Dim newIndex As Integer = e + 1
                tcMain.Items.RemoveAt(e)
                tcMain.Items.Insert(newIndex, tab)
                RenumberTabs()
                tcMain.SelectedIndex = newIndex
                clsCommon.IsDirty = True
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each header raises its menu events with its TabNum, so every TabNum must equal its tab's
    ''' index.
    ''' </summary>
    Private Sub RenumberTabs()
        For i As Integer = 0 To tcMain.Items.Count - 1
            CType(CType(tcMain.Items(i), TabItem).Header, ucGroupTabHeader).TabNum = i
        Next
    End Sub

    Private Sub Tab_RenameTab(Sender As Object, NewName As String)
        Try
            clsCommon.IsDirty = True
            ' The sender's TabNum finds the tab, which relies on RenumberTabs having kept it
            ' current. The frame is then told the new name.
            CType(CType(tcMain.Items(CType(Sender, ucGroupTabHeader).TabNum), TabItem).Content, ucButtonFrame).TabRenamed(NewName)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Friend Sub SaveXml()
        SaveXml($"{FilePath}{cFileName}")
    End Sub

    Private Sub ApplicationEnding(sender As Object, e As SessionEndingCancelEventArgs)
        ' Saves when the Windows session ends, whether or not there are unsaved changes.
        SaveXml()
    End Sub

    Private Sub AutoSaveTimer_Tick(sender As Object, e As EventArgs)
        If clsSettings.AutoSave AndAlso clsCommon.IsDirty Then SaveXml()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs) Handles btnHelp.Click
        Try
            Process.Start(My.Application.Info.DirectoryPath & "\RalneDor.chm")
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub btnMinimize_Click(sender As Object, e As RoutedEventArgs) Handles btnMinimize.Click
        ' The taskbar button is shown before minimizing. MainWindow_StateChanged then removes it
        ' again when MinimizeToSystray is set.
        Me.ShowInTaskbar = True
        Me.WindowState = WindowState.Minimized
    End Sub

    Private Sub ClickOrShowOnNotifyIcon()
        Try
            If Me.WindowState = WindowState.Minimized Then
                Me.WindowState = WindowState.Normal
                Me.Show()
            Else
                ' Setting Topmost on and then off brings the window to the front without leaving
                ' it above other windows.
                Me.Topmost = True
                Me.Topmost = False
                Me.Focus()
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub dpMain_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles dpMain.MouseDown
        Try
            ' DragMove lets the user drag the window by dpMain. It needs the left button to be
            ' down, hence the check.
            If e.LeftButton = Input.MouseButtonState.Pressed Then DragMove()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub GetMyWindowPosition()
        Try
            ' When the key is missing, the sizes from the XAML stay. Missing values inside the key
            ' fall back to 100, 100 and 0.
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(cSettingsKey)
            If key IsNot Nothing Then
                Me.Top = key.GetValue("Top", 100)
                Me.Left = key.GetValue("Left", 100)
                Me.Width = key.GetValue("Width", 0)
                key.Close()
            End If
            ' The width stays as stored while the height follows the content. The SizeChanged
            ' handler sets this again because a manual resize switches SizeToContent to Manual.
            Me.SizeToContent = SizeToContent.Height
            AddHandler SizeChanged, AddressOf MainWindow_SizeChanged
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub IsDirtyChanged(Dirty As Boolean)
        Try
            If Dirty Then
                ' An asterisk in the title marks unsaved changes.
                txtTitle.Text = "RalneDor 2 *"
                If clsSettings.AutoSave Then
                    ' Stop then Start restarts the interval, so autosave fires the set number of
                    ' minutes after the latest change, not the first.
                    AutoSaveTimer.Interval = TimeSpan.FromMinutes(clsSettings.AutoSaveInterval)
                    AutoSaveTimer.Stop()
                    AutoSaveTimer.Start()
                End If
            Else
                txtTitle.Text = "RalneDor"
                ' Once the data is saved, no autosave is pending.
                If clsSettings.AutoSave Then AutoSaveTimer.Stop()
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub LoadXml()
        LoadXml($"{FilePath}{cFileName}")
    End Sub

    Private Sub LoadXml(FilePath As String)
        Try
            ' Tabs are cleared before the file is read. A file that fails to load leaves no tabs or
            ' only some, and IsDirty is cleared so that close or autosave does not write them over
            ' the saved data.
            tcMain.Items.Clear()
            Dim xDoc As New XmlDocument
            xDoc.Load(FilePath)
            ' This expects the layout SaveXml writes: a RalneDor root with Tab children that each
            ' carry a Name attribute.
            Dim xList As XmlNodeList = xDoc.SelectNodes("RalneDor/Tab")
            For Each xTabNode As XmlNode In xList
                ' A Tab node with no Name attribute makes this throw, which goes to the handler
                ' below.
                Dim TabName As String = xTabNode.Attributes.Item("Name").Value
                Dim Num As Integer = AddNewTab(TabName)
                ' The index returned by AddNewTab leads to the new tab's frame, which reads its
                ' buttons from the same Tab node.
                Dim bf As ucButtonFrame = CType(CType(tcMain.Items(Num), TabItem).Content, ucButtonFrame)
                bf.LoadXML(xTabNode)
            Next
            clsCommon.IsDirty = False
        Catch ex As Exception
            clsCommon.IsDirty = False
            ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        Try
            ' Unsaved edits are written before the window closes. The tray icon is hidden so it
            ' does not stay in the notification area after exit.
            If clsCommon.IsDirty Then SaveXml()
            SaveMyWindowPosition()
            m_NotifyIcon.Visible = False
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' The window stays hidden while it is set up and is shown only at the end.
            Me.Hide()
            ' A second instance shows a message and ends the process without reading or writing
            ' any data.
            If clsCommon.AlreadyRunning = False Then
                Me.GetMyWindowPosition()
                clsSettings.LoadSettings()
                Me.FontSize = clsSettings.FontSize
                m_NotifyStrip.Items.Add(m_mnuShow)
                m_NotifyStrip.Items.Add(m_mnuExit)
                m_NotifyIcon.Icon = My.Resources.rocket
                m_NotifyIcon.ContextMenuStrip = m_NotifyStrip
                m_NotifyIcon.Visible = False
                m_NotifyIcon.Text = "RalneDor"
                If Directory.Exists(FilePath) = False Then Directory.CreateDirectory(FilePath)
                If File.Exists($"{FilePath}{cFileName}") = False Then
                    ' With no data file, one default tab is created. That marks the data dirty, so
                    ' the file is written when the window closes.
                    Tab_AddNewTab()
                Else
                    LoadXml()
                End If
            Else
                MessageBox.Show("RalneDor is already running!")
                Environment.Exit(0)
            End If

            ' IsDirtyChanged sets the interval from the settings. The tick saves only when AutoSave is
            ' on and there are unsaved changes.
            AddHandler AutoSaveTimer.Tick, AddressOf AutoSaveTimer_Tick
            ' Attached only after the tabs are built, so the dirty flag set while building them
            ' neither changes the title nor starts the autosave timer.
            AddHandler clsCommon.IsDirtyChanged, AddressOf IsDirtyChanged
            m_NotifyIcon.Visible = True
            Me.Show()
            ' Focuses the first tab, if any, so the keyboard works in the window right away.
            If tcMain.Items.Count > 0 Then tcMain.Items(0).Focus()
            AddHandler My.Application.ApplicationEnding, AddressOf ApplicationEnding
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs) Handles MyBase.PreviewKeyUp
        Try
            ' Ctrl+F opens the find window, or focuses it if it is already open.
            If My.Computer.Keyboard.CtrlKeyDown AndAlso e.Key = Input.Key.F Then
                cmnuFind_Click(cmnuFind, Nothing)
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        Me.SizeToContent = SizeToContent.Height
    End Sub

    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        Try
            ' When minimizing with MinimizeToSystray on, the taskbar button is removed, so the
            ' window is reached through the tray icon. Any other state also sets ShowInTaskbar to
            ' False.
            If Me.WindowState = WindowState.Minimized Then
                If clsSettings.MinimizeToSystray Then
                    Me.ShowInTaskbar = False
                End If
            Else
                Me.ShowInTaskbar = False
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub m_mnuShow_Click(sender As Object, e As EventArgs) Handles m_mnuShow.Click
        ClickOrShowOnNotifyIcon()
    End Sub

    Private Sub SaveMyWindowPosition()
        Try
            ' When the window is minimized, the values stored from the last save are kept.
            If Me.WindowState <> WindowState.Minimized Then
                Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(cSettingsKey)
                ' Values are stored as DWord, so the whole-number form of each coordinate is what
                ' gets restored.
                key.SetValue("Top", Me.Top, Microsoft.Win32.RegistryValueKind.DWord)
                key.SetValue("Left", Me.Left, Microsoft.Win32.RegistryValueKind.DWord)
                key.SetValue("Width", Me.Width, Microsoft.Win32.RegistryValueKind.DWord)
                key.Close()
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the RalneDor/Tab layout that LoadXml reads. The Name attribute comes from
    ''' clsCommon.MakeAttribute, and each frame's SaveXML text goes inside its Tab element as is.
    ''' </summary>
    Private Sub SaveXml(FilePath As String)
        Try
            Dim sb As New StringBuilder
            sb.AppendLine("<RalneDor>")
            For Each Tab As TabItem In tcMain.Items
                Dim th As ucGroupTabHeader = CType(Tab.Header, ucGroupTabHeader)
                sb.Append("<Tab ")
                sb.Append(clsCommon.MakeAttribute("Name", th.TabName))
                sb.AppendLine(">")
                Dim fr As ucButtonFrame = CType(Tab.Content, ucButtonFrame)
                sb.Append(fr.SaveXML)
                sb.AppendLine("</Tab>")
            Next
            sb.AppendLine("</RalneDor>")
            ' Replaces any existing file. IsDirty is cleared only after the write succeeds, so a
            ' failed write keeps the data dirty and close or autosave will try again.
            My.Computer.FileSystem.WriteAllText(FilePath, sb.ToString, False)
            clsCommon.IsDirty = False
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub tcMain_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles tcMain.ContextMenuOpening
        Try
            ' Paste is enabled only while a copied button is waiting.
            cmnuPasteButton.IsEnabled = clsCommon.CopiedButton IsNot Nothing
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles cmnuHelp.Click
        ' Opens the help file in the application folder with its associated program.
        Process.Start(IO.Path.Combine(My.Application.Info.DirectoryPath, "RalneDor.chm"))
    End Sub

    Private Sub MainWindow_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' F1 opens the same help file when the key is released.
        If e.Key = Key.F1 Then
            Process.Start(IO.Path.Combine(My.Application.Info.DirectoryPath, "RalneDor.chm"))
        End If
    End Sub
End Class
