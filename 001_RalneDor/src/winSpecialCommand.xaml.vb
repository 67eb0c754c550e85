' Dialog that records the chosen command number in CommandType and enables OK once a choice is
' made; OK and Cancel set DialogResult, which closes the window.
Imports System.Windows
Imports System.Windows.Controls

Public Class winSpecialCommand
    Public CommandType As Integer

    Private Sub rb_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim rb As RadioButton = sender

            ' The Tag is converted to an integer, so a non-numeric Tag throws and is shown as an
            ' error.
            CommandType = rb.Tag
            btnOK.IsEnabled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.DialogResult = True
    End Sub

    Private Sub KeyMouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Try
            Dim row As Integer
            Dim rb As RadioButton

            ' The clicked element's grid row selects the child at that index and stores row plus
            ' one, so row 0 gives command 1.
            row = Grid.GetRow(sender)
            rb = grdMain.Children(row)
            CommandType = row + 1
            rb.IsChecked = True

            btnOK.IsEnabled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
