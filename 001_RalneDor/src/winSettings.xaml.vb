' A settings dialog that copies clsSettings values into its controls on load and writes them back
' when the user clicks OK. The OK button is enabled only while the minutes box holds a numeric
' value. The auto-save checkbox turns the minutes box on and off. DialogResult becomes True only
' after every value has been written. ReloadRequired tells the caller whether the button size
' changed.
Imports System.Windows
Imports System.Windows.Controls
Imports NorriTra

Public Class winSettings
    ''' <summary>
    ''' Set only in btnOK_Click. The caller reads it after the dialog closes to decide whether a
    ''' reload is needed.
    ''' </summary>
    Friend ReloadRequired As Boolean = False
    Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            chkAutoSave.IsChecked = clsSettings.AutoSave
            chkNoDuble.IsChecked = clsSettings.DefaultToNoDoubleRun
            chkStart.IsChecked = clsSettings.AutoStart
            chkTray.IsChecked = clsSettings.MinimizeToSystray
            txtMinutes.Text = clsSettings.AutoSaveInterval.ToString
            txtMinutes.IsEnabled = chkAutoSave.IsChecked
            sldSize.Value = clsSettings.ButtonSize
            ' Setting slider values here also raises their ValueChanged handlers, so the size text
            ' boxes show the stored values from the start.
            sldFontSize.Value = clsSettings.FontSize
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub txtMinutes_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtMinutes.TextChanged
        ' IsNumeric also accepts values such as "2.5". On OK, CInt rounds that to even, so 2.5 is
        ' stored as 2.
        btnOK.IsEnabled = IsNumeric(txtMinutes.Text)
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' This must run before ButtonSize is overwritten below, or the comparison would always
            ' find the values equal.
            If sldSize.Value <> clsSettings.ButtonSize Then ReloadRequired = True
            clsSettings.AutoSave = chkAutoSave.IsChecked
            clsSettings.DefaultToNoDoubleRun = chkNoDuble.IsChecked
            clsSettings.AutoStart = chkStart.IsChecked
            clsSettings.MinimizeToSystray = chkTray.IsChecked
            clsSettings.AutoSaveInterval = CInt(txtMinutes.Text)
            ' Slider values are doubles, and CInt rounds them to the nearest integer, to even on a
            ' tie.
            clsSettings.ButtonSize = CInt(sldSize.Value)
            clsSettings.FontSize = CInt(sldFontSize.Value)
        Catch ex As Exception
            clsError.ShowError(ex)
            Exit Sub
        End Try
        ' Reached only when every setting was read. After a failure the dialog stays open, and
        ' settings assigned before the failing line keep their new values.
        Me.DialogResult = True
    End Sub
    Private Sub chkAutoSave_Checked(Sender As Object) Handles chkAutoSave.Checked
        txtMinutes.IsEnabled = True
    End Sub
    Private Sub chkAutoSave_Unchecked(Sender As Object) Handles chkAutoSave.Unchecked
        Try
            txtMinutes.IsEnabled = False
            ' Putting back the stored interval also raises TextChanged, which enables OK again, so
            ' a disabled box cannot block saving.
            If Not IsNumeric(txtMinutes.Text) Then txtMinutes.Text = clsSettings.AutoSaveInterval.ToString
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub sldSize_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldSize.ValueChanged
        txtSize.Text = CStr(sldSize.Value)
    End Sub
    Private Sub sldFontSize_ValueChanged(sender As System.Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldFontSize.ValueChanged
        txtFontSize.Text = CStr(sldFontSize.Value)
    End Sub
End Class
