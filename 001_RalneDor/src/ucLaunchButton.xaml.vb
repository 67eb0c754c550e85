Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports TsudaKageyu          'the GitHub package for icon extraction
Public Class ucLaunchButton
    Public Event Delete(Sender As Object, e As Object)
    Public Event DroppedOn(Sender As Object, e As DragEventArgs)     'sends the data of the drag and drop so we can re-arrange the buttons on the container

    Public Event MyMouseMove(Sender As Object, e As MouseEventArgs)
    Public Event MoveToTab(Sender As Object, e As Object)
    Dim m_ImageSource As ImageSource

    Private WithEvents FoundTimer As New DispatcherTimer
    Private TimerHits As Integer
    Private foundTooltip As ToolTip

    Friend Sub Found()
        Try
            ' 200 ms per tick times 10 ticks gives the flash length.
            FoundTimer.Interval = New TimeSpan(0, 0, 0, 0, 200)
            TimerHits = 0
            FoundTimer.Start()
            ' This reads whatever ToolTip object is on the button right now. ToolTipOpening
            ' replaces that object each time it opens, so the flash colours the latest one. A
            ' button not yet hovered may hold a String or Nothing, and then gets a new ToolTip.
            foundTooltip = TryCast(btnLaunch.ToolTip, ToolTip)
            If foundTooltip Is Nothing Then foundTooltip = New ToolTip With {.Content = Me.Description}
            With foundTooltip
                .PlacementTarget = btnLaunch
                .Placement = PlacementMode.Left
                .Background = Brushes.LightBlue
                .IsOpen = True
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Friend Sub LaunchMe()
        ' btnLaunch_Click does not use its event arguments, so passing Nothing is enough.
        btnLaunch_Click(btnLaunch, Nothing)
    End Sub

    Private Sub cmnuCopy_Click(sender As Object, e As RoutedEventArgs) Handles cmnuCopy.Click
        'put this button on the copy board
        clsCommon.CopiedButton = Me
    End Sub

    Private Sub cmnuDelete_Click(sender As Object, e As RoutedEventArgs) Handles cmnuDelete.Click
        RaiseEvent Delete(Me, Nothing)
    End Sub

    Private Sub cmnuProperties_Click(sender As Object, e As RoutedEventArgs) Handles cmnuProperties.Click
        Try
            ' The second argument is True only for special commands.
            Dim wp As New winProperties(Me, (Me.SpecialItem > clsSpecialCommands.SpecialItems.Undefined))
            If wp.ShowDialog Then
                clsCommon.IsDirty = True
                ' The icon is rebuilt after the dialog, using the same order as LoadXML.
                If Me.AltIcon.path = String.Empty Then
                    If Not Me.UseProgram = String.Empty Then
                        clsIcon.SetImage(Me.UseProgram, Me)
                    Else
                        clsIcon.SetImage(Me.FileName, Me)
                    End If
                Else
                    If Me.AltIcon.path.ToLower.EndsWith(".ico") Then
                        clsIcon.SetImageFromIcon(System.Drawing.Icon.ExtractAssociatedIcon(Me.AltIcon.path), Me)
                    Else
                        Dim iconExtractor As New IconExtractor(Me.AltIcon.path)
                        Dim icon = iconExtractor.GetIcon(Me.AltIcon.iconNumber)
                        clsIcon.SetImageFromIcon(icon, Me)
                    End If
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A special button takes its text from clsSpecialCommands.Names and its icon from an empty
    ''' program path.
    ''' </summary>
    Friend Sub InitiateSpecialButton(Type As clsSpecialCommands.SpecialItems)
        Try
            Me.Description = clsSpecialCommands.Names(Type)
            Me.ToolTip = Me.Description
            Me.SpecialItem = Type
            'we have two graphic for a line break - pass it whatever in case it is a line break
            clsIcon.SetImage("", Me)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Every attribute except WinStyle, AltIconPath and AltIconNo must be present. A missing one
    ''' throws, and ShowError catches it, so the properties after it keep their old values.
    ''' </summary>
    Friend Sub LoadXML(XMLdata As Xml.XmlNode)
        Try
            'now there could be the original program or alternate icon to maintain
            Me.UseProgram = XMLdata.Attributes("UseProgram").Value
            Me.CommandLineArguments = XMLdata.Attributes("Arguments").Value
            Me.Description = XMLdata.Attributes("Description").Value
            Me.FileName = XMLdata.Attributes("FileName").Value
            ' SaveXML writes these Booleans as "True" or "False", which CBool reads back.
            Me.PreventDoubleRun = CBool(XMLdata.Attributes("NoDoubleRun").Value)
            Me.RunAsAdministrator = CBool(XMLdata.Attributes("RunAsAdmin").Value)
            Me.StartupFolder = XMLdata.Attributes("StartupFolder").Value
            Me.SpecialItem = CInt(XMLdata.Attributes("SpecialItem").Value)
            ' Older saves have no WinStyle, so the Normal default stays.
            If Not XMLdata.Attributes("WinStyle") Is Nothing Then
                Me.WinStyle = CInt(XMLdata.Attributes("WinStyle").Value)
            End If
            ' No file name and no special command marks a UWP entry. The tooltip then shows grey
            ' and skips the running check.
            If Me.FileName = String.Empty AndAlso Me.SpecialItem = clsSpecialCommands.SpecialItems.Undefined Then
                Me.IsUWP = True
            End If
            'and finally we have the all important icon
            Dim ai As New clsIcon.AlternateIcon
            ' AltIconNo is read only when AltIconPath exists. SaveXML always writes both.
            If Not XMLdata.Attributes("AltIconPath") Is Nothing Then
                ai.path = XMLdata.Attributes("AltIconPath").Value
                ai.iconNumber = CInt(XMLdata.Attributes("AltIconNo").Value)
            Else
                ai.path = String.Empty
                ai.iconNumber = Nothing
            End If
            Me.AltIcon = ai
            If ai.path <> String.Empty Then
                'we have an alternate icon
                If Not File.Exists(ai.path) Then
                    ' A moved or deleted icon file falls back to the program's icon below. AltIcon
                    ' keeps the stored path, because ai is a copy.
                    ai.path = String.Empty
                End If
            End If
            'we have a program to back-up, or it is actually an icon file
            'For backward compatiblity we need to get the original
            'program name if alternate icon is blank and in case file is moved
            'try to bypass the original icon dll and extract from original program
            'original as from version 2 of this program.
            Dim program As String
            ' Icon order is the alternate icon first, then UseProgram, then FileName.
            If ai.path = String.Empty Then
                'we have the original program
                If Not Me.UseProgram = String.Empty Then
                    'we prefer this over the filename (UWP and Steam uses a different (combination) approach)
                    program = Me.UseProgram
                Else
                    program = Me.FileName
                End If
                clsIcon.SetImage(program, Me)
            Else
                'setImageFromIcon otherwise
                If ai.path.ToLower.EndsWith(".ico") Then
                    clsIcon.SetImageFromIcon(System.Drawing.Icon.ExtractAssociatedIcon(Me.AltIcon.path), Me)
                Else
                    Dim iconExtractor As New IconExtractor(ai.path)
                    Dim icon = iconExtractor.GetIcon(ai.iconNumber)
                    clsIcon.SetImageFromIcon(icon, Me)
                End If
            End If

            'we can now set the overall tooltip
            Dim TTip As New ToolTip
            TTip.Content = Me.Description
            btnLaunch.ToolTip = TTip
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' If an attribute fails, the error is shown and the XML built so far is returned.
    ''' </summary>
    Friend Function SaveXML() As String
        Dim xml As New StringBuilder
        Try
            xml.Append("<LaunchItem ")
            xml.Append(clsCommon.MakeAttribute("UseProgram", Me.UseProgram))
            xml.Append(clsCommon.MakeAttribute("StartupFolder", Me.StartupFolder))
            ' The special command is stored as its number, which LoadXML reads back with CInt.
            xml.Append(String.Format("SpecialItem=""{0}"" ", CInt(Me.SpecialItem)))
            xml.Append(String.Format("RunAsAdmin=""{0}"" ", Me.RunAsAdministrator))
            xml.Append(String.Format("NoDoubleRun=""{0}"" ", Me.PreventDoubleRun))
            xml.Append(clsCommon.MakeAttribute("FileName", Me.FileName))
            xml.Append(clsCommon.MakeAttribute("Description", Me.Description))
            xml.Append(clsCommon.MakeAttribute("Arguments", Me.CommandLineArguments))
            xml.Append(clsCommon.MakeAttribute("AltIconPath", Me.AltIcon.path))
            xml.Append(clsCommon.MakeAttribute("WinStyle", CStr(Me.WinStyle)))
            ' This last attribute has no trailing space, so "/>" follows it directly.
            xml.Append(String.Format("AltIconNo=""{0}""", Me.AltIcon.iconNumber))
            xml.Append("/>")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return xml.ToString
    End Function

    Private Sub btnLaunch_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnLaunch.Click
        Try
            Dim lnch As New clsLaunch(Me)
            'if this is the registry editor we can run
            If Me.SpecialItem = clsSpecialCommands.SpecialItems.Undefined AndAlso Me.FileName.ToLower.EndsWith("regedit.exe") AndAlso Me.CommandLineArguments IsNot Nothing AndAlso Me.CommandLineArguments.Trim.ToUpper.StartsWith("HKEY_") Then
                lnch.RunRegedit()
            Else
                lnch.Run()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub btnLaunch_MouseMove(sender As Object, e As MouseEventArgs) Handles btnLaunch.PreviewMouseMove
        Try
            ' A drag starts only with Ctrl and the left button held, so a plain click still
            ' launches.
            If Mouse.LeftButton = MouseButtonState.Pressed AndAlso My.Computer.Keyboard.CtrlKeyDown Then
                RaiseEvent MyMouseMove(Me, e)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ucLaunchButton_Drop(sender As Object, e As System.Windows.DragEventArgs) Handles Me.Drop
        RaiseEvent DroppedOn(Me, e)
    End Sub

    Private Sub ucLaunchButton_ToolTipOpening(sender As Object, e As System.Windows.Controls.ToolTipEventArgs) Handles btnLaunch.ToolTipOpening
        Try
            'the tool-tip contains the friendly name - all other information is from the XML store
            'the tooltip also has the colour of the running applications
            Dim tip As New ToolTip
            tip.Content = Me.Description
            If IsUWP Then
                tip.Background = Brushes.LightGray
            ElseIf clsCommon.IsRunning(Me.FileName) Then
                If PreventDoubleRun Then
                    tip.Background = Brushes.Pink
                Else
                    tip.Background = Brushes.Yellow
                End If
            Else
                tip.Background = Brushes.PaleGreen
            End If
            btnLaunch.ToolTip = tip
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub FoundTimer_Tick(sender As Object, e As EventArgs) Handles FoundTimer.Tick
        Try
            'the "found" function is called by the container when a search string
            'has successfully found this item - we want to flash it.
            Select Case TimerHits
                ' Even ticks hide the image and odd ticks show it again, through the same
                ' imgButton that the Image property fills.
                Case 0, 2, 4, 6, 8
                    btnLaunch.Content = Nothing       'remove from screen (flash)
                Case 1, 3, 5, 7, 9
                    btnLaunch.Content = imgButton  'restore
            End Select
            ' TimerHits runs 0 to 9 at 200 ms a tick, so the flash lasts about two seconds. Tick 9
            ' restores the image before stopping, so the button never stays blank.
            If TimerHits > 8 Then
                FoundTimer.Stop()
                TimerHits = 0
                foundTooltip.IsOpen = False
            Else
                TimerHits += 1
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The size is read from the settings once, when the control loads.
    ''' </summary>
    Private Sub ucLaunchButton_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        btnLaunch.Height = clsSettings.ButtonSize
        btnLaunch.Width = clsSettings.ButtonSize
    End Sub
#Region " Interface"
    Friend Property CommandLineArguments As String          'arguments when the program is called
    Friend Property Description As String                      'description (tooltip) of the thing
    Friend Property FileName As String                             'name of program, full path
    Friend Property Image As ImageSource
        Set(value As ImageSource)
            m_ImageSource = value
            imgButton.Source = Me.m_ImageSource
        End Set
        Get
            Return m_ImageSource
        End Get
    End Property
    Friend Property PreventDoubleRun As Boolean             'possibly a singleton we can't open twice
    Friend Property RunAsAdministrator As Boolean       'we should run as administrator
    Friend Property SpecialItem As clsSpecialCommands.SpecialItems      'if StartupFolder has a special windows value
    Friend Property StartupFolder As String       'may be called FileLocation
    Friend Property UseProgram As String
    Friend Property WasMoved As Boolean     'this has just moved to a new tab, so
    '                                          don't run or process drag drop on arrival.
    Friend Property AltIcon As clsIcon.AlternateIcon
    Friend Property WinStyle As ProcessWindowStyle = ProcessWindowStyle.Normal

    Friend Property IsUWP As Boolean
#End Region
    'the context menu
    Private Sub cmnuMove_Click(sender As Object, e As RoutedEventArgs) Handles cmnuMove.Click
        ' The container handles removing this button, as it does for Delete.
        RaiseEvent MoveToTab(Me, Nothing)   'like Delete - it is simply an order to remove us from the current tab.
    End Sub
End Class
