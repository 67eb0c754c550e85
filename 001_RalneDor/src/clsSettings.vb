' Keeps user preferences in shared fields backed by a per-user registry key under
' HKEY_CURRENT_USER. LoadSettings copies stored values into the fields and falls back to the
' in-code defaults for any value or key that is missing. SaveSettings writes every field back and
' creates the key if needed. Booleans are stored as "True"/"False" strings and numbers as DWORDs,
' so both methods must agree on value names and kinds. Errors in either method go to
' clsError.ShowError rather than to the caller.
Imports Microsoft.Win32
Public Class clsSettings
    Private Const cTopKey As String = "Software\Example Author\RalneDor"
    Private Const cSettingsKey As String = cTopKey & "\Settings"
    Private Const cAutoStart As String = "AutoStart"
    Private Const cMinimize As String = "MinimizeToSystray"
    Private Const cAutoSave As String = "AutoSave"
    Private Const cNoDouble As String = "noDoubleRun"
    Private Const cInterval As String = "Interval"
    Private Const cAltIconPath As String = "AltIconPath"
    Private Const cAltIconNo As String = "AltIconNo"
    Private Const cButtonSize As String = "ButtonSize"
    Private Const cFontSize As String = "FontSize"

    ''' <summary>
    ''' These defaults apply until LoadSettings finds a stored value, and they are what a Ctrl-key
    ''' reset writes back if nothing changed them earlier.
    ''' </summary>
    Friend Shared AutoSave As Boolean = False
    Friend Shared AutoSaveInterval As Integer = 5
    Friend Shared AutoStart As Boolean = False
    Friend Shared MinimizeToSystray As Boolean = False
    Friend Shared DefaultToNoDoubleRun As Boolean = True
    Friend Shared AltIcon As clsIcon.AlternateIcon = Nothing
    Friend Shared ButtonSize As Integer = 33
    Friend Shared FontSize As Integer = 12
    Friend Shared Sub LoadSettings()
        Try
            ' Always SaveSettings if Ctrl-key is down
            Dim reset As Boolean = My.Computer.Keyboard.CtrlKeyDown

            ' Clearing the path first means that a reset or a missing key leaves no alternate icon
            ' path.
            AltIcon.path = String.Empty
            If Not reset Then
                ' OpenSubKey returns Nothing when the key has never been created, such as on first
                ' run, and then every field keeps its current value.
                Dim theKey As RegistryKey = Registry.CurrentUser.OpenSubKey(cSettingsKey)

                If Not IsNothing(theKey) Then
                    ' Strings written by SaveSettings, such as "True", convert back through CBool,
                    ' and the second argument is the default used when the value name is absent.
                    AutoStart = CBool(theKey.GetValue(cAutoStart, "False"))
                    MinimizeToSystray = CBool(theKey.GetValue(cMinimize, "False"))
                    AutoSave = CBool(theKey.GetValue(cAutoSave, "False"))
                    DefaultToNoDoubleRun = CBool(theKey.GetValue(cNoDouble, "True"))
                    AutoSaveInterval = CInt(theKey.GetValue(cInterval, 5))
                    AltIcon.path = CStr(theKey.GetValue(cAltIconPath, String.Empty))
                    AltIcon.iconNumber = CInt(theKey.GetValue(cAltIconNo, 0))
                    ButtonSize = CInt(theKey.GetValue(cButtonSize, 33))
                    FontSize = CInt(theKey.GetValue(cFontSize, 12))
                    theKey.Close()
                End If
            Else
                ' Holding Ctrl skips reading and overwrites the stored values with the fields'
                ' current values.
                SaveSettings() ' If Ctrl-key is down when starting shortcut editor
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Friend Shared Sub SaveSettings()
        Try
            ' CreateSubKey opens the key if it exists or creates it if not, so saving also works
            ' on first run.
            Dim theKey As RegistryKey = Registry.CurrentUser.CreateSubKey(cSettingsKey)

            theKey.SetValue(cAutoStart, AutoStart.ToString, RegistryValueKind.String)
            theKey.SetValue(cMinimize, MinimizeToSystray.ToString, RegistryValueKind.String)
            theKey.SetValue(cAutoSave, AutoSave.ToString, RegistryValueKind.String)
            theKey.SetValue(cNoDouble, DefaultToNoDoubleRun.ToString, RegistryValueKind.String)
            theKey.SetValue(cInterval, AutoSaveInterval, RegistryValueKind.DWord)
            theKey.SetValue(cAltIconPath, AltIcon.path, RegistryValueKind.String)
            theKey.SetValue(cAltIconNo, AltIcon.iconNumber, RegistryValueKind.DWord)
            theKey.SetValue(cButtonSize, ButtonSize, RegistryValueKind.DWord)
            theKey.SetValue(cFontSize, FontSize, RegistryValueKind.DWord)
            theKey.Close()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
