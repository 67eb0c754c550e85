Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Under Mono the registry is kept in files under HOME; .ci/run gives the tests a throw-away HOME.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SaveSettingsWritesEachValueAsLoadSettingsReadsIt()
        ' The booleans alternate True and False and the four numbers all differ, so a value
        ' written under a neighbouring name shows up as a mismatch.
        clsSettings.AutoSave = True
        clsSettings.AutoSaveInterval = 7
        clsSettings.AutoStart = False
        clsSettings.MinimizeToSystray = True
        clsSettings.DefaultToNoDoubleRun = False
        clsSettings.AltIcon = New clsIcon.AlternateIcon With {.path = "C:\Icons\tools.dll", .iconNumber = 3}
        clsSettings.ButtonSize = 40
        clsSettings.FontSize = 14

        clsSettings.SaveSettings()

        ' The key is read directly rather than through LoadSettings, so the test pins the value
        ' names and kinds that LoadSettings reads back.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Example Author\RalneDor\Settings")
            ' Booleans are stored as the text True or False, not as numbers.
            AssertValue(key, "AutoSave", "True", RegistryValueKind.String)
            AssertValue(key, "AutoStart", "False", RegistryValueKind.String)
            AssertValue(key, "MinimizeToSystray", "True", RegistryValueKind.String)
            ' DefaultToNoDoubleRun is saved as noDoubleRun, and AutoSaveInterval as Interval
            ' below.
            AssertValue(key, "noDoubleRun", "False", RegistryValueKind.String)
            AssertValue(key, "Interval", 7, RegistryValueKind.DWord)
            AssertValue(key, "AltIconPath", "C:\Icons\tools.dll", RegistryValueKind.String)
            AssertValue(key, "AltIconNo", 3, RegistryValueKind.DWord)
            AssertValue(key, "ButtonSize", 40, RegistryValueKind.DWord)
            AssertValue(key, "FontSize", 14, RegistryValueKind.DWord)
        End Using
    End Sub

    Private Shared Sub AssertValue(Key As RegistryKey, Name As String, Expected As Object, Kind As RegistryValueKind)
        ' GetValue returns a DWord as a boxed Integer, so the expected value must be the Integer
        ' 7, not the text "7".
        Assert.Equal(Expected, Key.GetValue(Name))
        ' The kind is checked separately, so a number saved as text fails even when its value
        ' reads back the same.
        Assert.Equal(Kind, Key.GetValueKind(Name))
    End Sub
End Class
