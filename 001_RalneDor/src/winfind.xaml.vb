' A search box that collects text and reports it to its owner through events; it does not search
' by itself. The Next button or Enter raises FindButton with the raw text, Ctrl+X raises Xecute
' and then closes the window, and Escape works in two stages. Every close, whichever path caused
' it, passes through the Closing handler, which raises IsClosing.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class winFind

    Public Event FindButton(Sender As Object, Text As String)
    Public Event Xecute(Sender As Object)
    Public Event IsClosing(Sender As Object)

    Private Sub btnNext_Click(sender As Object, e As RoutedEventArgs) Handles btnNext.Click

        RaiseEvent FindButton(Me, txtProgram.Text)

    End Sub

    Private Sub txtProgram_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtProgram.TextChanged
        ' Text made only of spaces keeps Next disabled, but Enter raises FindButton without this
        ' check, so it can report empty or blank text.
        btnNext.IsEnabled = txtProgram.Text.Trim.Length > 0
    End Sub

    Private Sub winFind_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtProgram.Focus()
    End Sub

    Private Sub txtProgram_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProgram.KeyDown

        Try

            If e.Key = Key.Enter Then
                RaiseEvent FindButton(Me, txtProgram.Text)
                Exit Sub
            End If

            ' Escape first clears any text and only closes the window when the box is already
            ' empty, so two presses are needed when text is present.
            If e.Key = Key.Escape Then
                If txtProgram.Text.Length > 0 Then
                    txtProgram.Text = String.Empty
                    Exit Sub
                Else
                    Me.Close()
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub txtProgram_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles txtProgram.PreviewKeyUp

        ' This runs on key release, so Ctrl must still be held when X comes up for Xecute to fire.
        If My.Computer.Keyboard.CtrlKeyDown Then
            If e.Key = Key.X Then
                RaiseEvent Xecute(Me)
                Me.Close()
            End If
        End If

    End Sub

    Private Sub winFind_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        RaiseEvent IsClosing(sender)
    End Sub
End Class
