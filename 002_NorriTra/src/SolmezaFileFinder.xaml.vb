Imports Microsoft.Win32

''' <summary>
''' A file name in a text box, which the user may type or paste into (a web address too), and a
''' browse button. Cancelling the browse dialog raises SelectionCancelled.
''' </summary>
Public Class SolmezaFileFinder

    Public Delegate Sub SelectionCancelledEventHandler(ByVal Sender As Object)

    Public Event SelectionCancelled As SelectionCancelledEventHandler

    Private m_InitialFile As String = String.Empty

    Public Property SelectedFile() As String
        Get
            Return txtFile.Text
        End Get
        Set(ByVal value As String)
            txtFile.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Where the browse dialog opens: the file's folder, with the file's name filled in.
    ''' </summary>
    Public Property InitialFile() As String
        Get
            Return m_InitialFile
        End Get
        Set(ByVal value As String)
            m_InitialFile = value
        End Set
    End Property

    Private Sub btnBrowse_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnBrowse.Click
        Dim dlg As New OpenFileDialog
        ' Only an existing file sets the start; anything else, such as a web address, leaves the
        ' dialog's default folder.
        If IO.File.Exists(m_InitialFile) Then
            dlg.InitialDirectory = IO.Path.GetDirectoryName(m_InitialFile)
            dlg.FileName = IO.Path.GetFileName(m_InitialFile)
        End If
        If dlg.ShowDialog = True Then
            SelectedFile = dlg.FileName
        Else
            RaiseEvent SelectionCancelled(Me)
        End If
    End Sub
End Class
