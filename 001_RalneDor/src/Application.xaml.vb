' Re-raises WPF's SessionEnding as ApplicationEnding, passing the same sender and cancelable
' arguments to any subscriber.
Imports System.Windows

Public Class Application
    Public Event ApplicationEnding(sender As Object, e As SessionEndingCancelEventArgs)

    Private Sub Application_SessionEnding(sender As Object, e As SessionEndingCancelEventArgs) Handles Me.SessionEnding
        RaiseEvent ApplicationEnding(sender, e)
    End Sub

End Class
