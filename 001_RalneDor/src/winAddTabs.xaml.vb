' Modal dialog that collects tab names typed one per line; the caller reads TabNames after the
' dialog returns True.
Imports System.Windows

Public Class winAddTabs

    Private m_Names() As String

    Friend ReadOnly Property TabNames As String()
        Get
            Return m_Names
        End Get
    End Property

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        Try
            ' LFs are stripped before splitting, and whitespace-only input still fills m_Names but
            ' returns False, so TabNames is only meaningful after a True result.
            m_Names = txtNames.Text.Replace(vbLf, "").Split(vbCrLf)

            If txtNames.Text.Trim.Length > 0 Then
                DialogResult = True
            Else
                DialogResult = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
            DialogResult = False
        End Try
    End Sub

    Private Sub winAddTabs_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        txtNames.Focus()

    End Sub
End Class
