' Shows an exception in a modal winError window, blocking until it closes.
Imports System.Windows

Public Class clsError
    Public Shared Sub ShowError(ByVal ex As Exception)
        Dim frmError As New winError(ex)
        frmError.ShowDialog()
    End Sub
End Class
