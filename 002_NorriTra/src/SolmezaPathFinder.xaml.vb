Imports System.Windows.Forms

''' <summary>
''' A folder in a text box, which the user may also type into, and a browse button. WPF on net48
''' has no folder dialog, so the Windows Forms one is used.
''' </summary>
Public Class SolmezaPathFinder

    Private m_InitialPath As String = String.Empty

    Public Property SelectedPath() As String
        Get
            Return txtPath.Text
        End Get
        Set(ByVal value As String)
            txtPath.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The folder the browse dialog opens at.
    ''' </summary>
    Public Property InitialPath() As String
        Get
            Return m_InitialPath
        End Get
        Set(ByVal value As String)
            m_InitialPath = value
        End Set
    End Property

    Private Sub btnBrowse_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnBrowse.Click
        Using dlg As New FolderBrowserDialog
            dlg.SelectedPath = If(m_InitialPath, String.Empty)
            If dlg.ShowDialog = DialogResult.OK Then SelectedPath = dlg.SelectedPath
        End Using
    End Sub
End Class
