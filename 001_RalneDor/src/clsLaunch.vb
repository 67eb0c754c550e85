' Starts whatever a launch button points at. Run hands special commands to clsSpecialCommands.
' Otherwise it builds a ProcessStartInfo from the button's file, helper program, arguments, window
' style and startup folder, and asks AllowRun whether a new process may start. When double runs
' are blocked, AllowRun brings an already running copy to the front instead. RunRegedit is a
' separate entry point that opens Registry Editor at the key held in the button's arguments.
Imports Microsoft.Win32
Imports System.Diagnostics
Imports System.IO

Public Class clsLaunch
    ''' <summary>
    ''' ShowWindow commands: 5 shows the window, and 9 restores it from minimized or maximized to
    ''' its normal size.
    ''' </summary>
    Const SW_SHOW As Integer = 5
    Const SW_RESTORE As Integer = 9
    Private Button As ucLaunchButton
    Friend Declare Function SetForegroundWindow Lib "user32.dll" Alias "SetForegroundWindow" (ByVal hWnd As IntPtr) As Boolean
    Friend Declare Function ShowWindow Lib "user32.dll" Alias "ShowWindow" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean

    Public Sub New(ByVal lb As ucLaunchButton)
        Button = lb
    End Sub

    Public Sub RunRegedit()
        Dim RegName As String = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Applets\Regedit"
        Dim RegKey As String = Button.CommandLineArguments.Trim
        Try
            ' Registry Editor opens at the key stored in LastKey, so writing it first makes the
            ' editor start at the requested key.
            Registry.SetValue(RegName, "LastKey", RegKey)
            Process.Start("regedit.exe")
        Catch ex As System.ComponentModel.Win32Exception
            'Ignore this - presumably UAC setting prevents run.
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Public Sub Run()
        Dim ProcessStartInfoX As ProcessStartInfo
        Dim PName As String

        Try
            If Button.SpecialItem > clsSpecialCommands.SpecialItems.Undefined Then
                clsSpecialCommands.ExecuteSpecialCommand(Button.SpecialItem)
            Else
                'Get possible "program" to run program with
                PName = Button.FileName
                ' Quoted when it contains a space so it stays one argument; for example C:\My
                ' Docs\a.txt becomes "C:\My Docs\a.txt".
                If PName.Contains(" ") Then
                    PName = String.Format("""{0}""", PName)
                End If
                If Button.UseProgram <> String.Empty Then
                    ' With a helper program, the file becomes its only argument and
                    ' CommandLineArguments are not passed; for example notepad.exe is started with
                    ' "C:\My Docs\a.txt".
                    ProcessStartInfoX = New ProcessStartInfo(Button.UseProgram, PName)
                ElseIf Button.CommandLineArguments <> String.Empty Then
                    'No "Program" but passing arguments to the program
                    ProcessStartInfoX = New ProcessStartInfo(PName, Button.CommandLineArguments)
                Else
                    ProcessStartInfoX = New ProcessStartInfo(PName)

                End If
                ProcessStartInfoX.WindowStyle = Button.WinStyle
                ' Holding Alt while launching also requests elevation; the runas verb needs
                ' UseShellExecute.
                If Button.RunAsAdministrator Or My.Computer.Keyboard.AltKeyDown Then
                    ProcessStartInfoX.UseShellExecute = True
                    ProcessStartInfoX.Verb = "runas"
                End If
                ' AllowRun gets the unquoted name so its extension and process-name checks see the
                ' real file name.
                If AllowRun(Button.FileName) Then
                    ProcessStartInfoX.WorkingDirectory = Button.StartupFolder
                    Try
                        Process.Start(ProcessStartInfoX)
                    Catch ex As Exception
                        ' A start failure shows a short message box instead of the error dialog.
                        System.Windows.MessageBox.Show("Oops! Can't start that program!", "RalneDor")
                    End Try
                End If
            End If
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Function AllowRun(ByVal ProgramName As String) As Boolean
        Dim pname As String
        Dim Success As Boolean = True
        Dim p As Process
        Try
            ' GetExtension keeps the original case and the comparison is exact, so only a name
            ' ending in lowercase .exe is checked for a running copy.
            If Path.GetExtension(ProgramName) = ".exe" Then
                If Button.PreventDoubleRun Then
                    pname = Path.GetFileNameWithoutExtension(ProgramName)
                    p = Process.GetProcessesByName(pname).FirstOrDefault
                    If Not p Is Nothing Then
                        'Only process match might be explorer itself
                        If pname.ToLower <> "explorer" Then
                            ' SW_SHOW followed by SW_RESTORE brings a hidden or minimized window
                            ' back before it is moved to the foreground.
                            ShowWindow(p.MainWindowHandle, SW_SHOW)
                            ShowWindow(p.MainWindowHandle, SW_RESTORE)
                            SetForegroundWindow(p.MainWindowHandle)
                            ' Returning False stops Run from starting a second copy.
                            Success = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' After an error Success is still True, so the launch goes ahead.
            clsError.ShowError(ex)
        End Try
        Return Success
    End Function
End Class
