' Shows an exception passed to the constructor, with the program name, version, current time, OS
' and a trimmed error text. It can also hand these details to the default mail client as a
' prefilled message. The window closes after the mail attempt, whether or not that attempt
' succeeds.
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.VisualBasic.ApplicationServices
Public Class winError
    Private m_Ex As Exception
    Sub New(ex As Exception)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        m_Ex = ex
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dim info As AssemblyInfo = My.Application.Info

        txtProgram.Text = info.ProductName

        txtVersion.Text = String.Format("{0}.{1}.{2}", info.Version.Major,
                                        info.Version.Minor, info.Version.Build)
        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString

        txtOS.Text = My.Computer.Info.OSFullName

        txtError.Text = FilterErrorText(m_Ex.ToString())

    End Sub

    Private Function FilterErrorText(ErrorText As String) As String
        Dim theLines() As String = ErrorText.Split(CType(vbCr, Char()))
        Dim sb As New Text.StringBuilder
        sb.Append(theLines(0))
        For Each line In theLines
            If line.Contains(".vb:") Then
                sb.Append(line)
            End If
        Next
        Return sb.ToString
    End Function

    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click

        Try
            Dim theAdress As String = "support@launcher.example"
            Dim theSubject As String = String.Format("Error in {0}", txtProgram.Text)

            ' %0D%0A is the percent-encoded CR LF that a mailto body needs for its line breaks.
            ' FilterErrorText splits on CR, so the error's lines are separated by bare LFs.
            Dim body As String = String.Format("{0} ver. {1}%0D%0ATime: {2}%0D%0AOS: {3}%0D%0A%0D%0A{4}",
                                               txtProgram.Text, txtVersion.Text, txtTime.Text, txtOS.Text,
                                               txtError.Text.Replace(vbLf, "%0D%0A"))
            ' Process.Start hands the mailto URI to the system's default mail handler; if it
            ' fails, a plain message box appears instead of the error dialog.
            Process.Start(String.Format("mailto:{0}?subject={1}&body={2}", theAdress, theSubject, body))
        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            Close()
        End Try
    End Sub

End Class
