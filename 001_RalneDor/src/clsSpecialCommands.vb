''' <summary>
''' Runs the system actions listed in the SpecialItems enum: opening Control Panel pages, locking
''' the session, suspending or hibernating, and logging off, shutting down or restarting through the
''' shutdown tool after a Yes/No confirmation. ExecuteSpecialCommand is the only public entry point,
''' and each action method catches its own exceptions and reports them through clsError.ShowError.
''' Holding Alt while opening a Control Panel page asks for elevation, and m_IsShuttingDown records
''' that a confirmed shutdown-type command was started.
''' </summary>
Public Class clsSpecialCommands
    Private Shared m_IsShuttingDown As Boolean

    Public Enum SpecialItems
        Undefined
        AddRemovePrograms
        LockWorkstation
        Logoff
        OpenControlPanel
        Shutdown
        Restart
        Standby
        Hibernate
    End Enum
    ''' <summary>
    ''' Indexed by the enum's numeric value, so its order must match SpecialItems:
    ''' Names(SpecialItems.Logoff) is Names(3), "Log off", and Undefined maps to the empty string at
    ''' index 0.
    ''' </summary>
    Public Shared Names() As String = New String() {String.Empty, "Add/Remove programs", "Lock workstation",
        "Log off", "Open control panel", "Shut down", "Restart", "Standby", "Hibernate"}

    ''' <summary>
    ''' Values outside the enum match no case and do nothing, while Undefined throws inside the Try,
    ''' so it is shown by ShowError and never reaches the caller.
    ''' </summary>
    Public Shared Sub ExecuteSpecialCommand(CommandType As SpecialItems)
        Try
            Select Case CommandType

                Case SpecialItems.AddRemovePrograms
                    AddRemovePrograms()
                Case SpecialItems.Hibernate
                    Hibernate()
                Case SpecialItems.LockWorkstation
                    Lock_Workstation()
                Case SpecialItems.Logoff
                    LogOff()
                Case SpecialItems.OpenControlPanel
                    OpenControlPanel()
                Case SpecialItems.Restart
                    Restart()
                Case SpecialItems.Shutdown
                    Shutdown()
                Case SpecialItems.Standby
                    Standby()

                Case SpecialItems.Undefined
                    Throw New NotImplementedException("Undefined special item")

            End Select

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Win32 call that locks the current session at once and shows the sign-in screen.
    ''' </summary>
    Friend Declare Sub LockWorkStation Lib "user32.dll" Alias "LockWorkStation" ()

    Private Shared Sub OpenControlPanel()
        Try
            Dim Command As New ProcessStartInfo("control")

            If My.Computer.Keyboard.AltKeyDown Then
                ' The "runas" verb only works through the shell, so UseShellExecute must be on for
                ' the elevation prompt to appear.
                Command.UseShellExecute = True
                Command.Verb = "runas" ' Run as administrator
            End If
            System.Diagnostics.Process.Start(Command)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Shared Sub AddRemovePrograms()
        Try
            Dim Command As New ProcessStartInfo("control", "appwiz.cpl")

            If My.Computer.Keyboard.AltKeyDown Then
                Command.UseShellExecute = True
                Command.Verb = "runas" ' Run as administrator
            End If
            System.Diagnostics.Process.Start(Command)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Shared Sub Lock_Workstation()
        Try
            LockWorkStation()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Shared Sub LogOff()
        ' For shutdown.exe, -l logs off the current user, and -s and -r below shut down or
        ' restart, with -t 0 removing the default delay.
        QueryShutdownAction("Log off", "-l")
    End Sub
    Private Shared Sub Shutdown()
        QueryShutdownAction("Shut down the computer", "-s -t 0")
    End Sub
    Private Shared Sub Restart()
        QueryShutdownAction("Restart the computer", "-r -t 0")
    End Sub
    Private Shared Sub QueryShutdownAction(Action As String, Command As String)
        Try
            ' Builds a prompt such as "Are you sure you want to Restart the computer?", and any
            ' answer other than Yes leaves the flag unset and runs nothing.
            If System.Windows.MessageBox.Show($"Are you sure you want to {Action}?", My.Application.Info.ProductName,
                               System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.Yes Then
                m_IsShuttingDown = True
                Process.Start("shutdown", Command)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Sub Standby()
        Try
            ' The arguments are force = True, which suspends without asking applications, and
            ' disableWakeEvent = False, so wake events can still resume the machine.
            System.Windows.Forms.Application.SetSuspendState(System.Windows.Forms.PowerState.Suspend, True, False)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Shared Sub Hibernate()
        Try
            System.Windows.Forms.Application.SetSuspendState(System.Windows.Forms.PowerState.Hibernate, True, False)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
