Imports System.Windows

Public Class winNoLink

    ''' <summary>
    ''' btnOk is both default and cancel, so Enter and Escape both close.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs) Handles btnOk.Click
        'Only dialog that still works with modeless so we'll just close it.
        Me.Close()
    End Sub
End Class
