' A tab header control that turns its context-menu clicks into events carrying its tab number or a
' tab name, leaving the actual tab changes to whatever handles those events. Renaming happens in
' place: the rename command swaps the header text for an edit box, and pressing Enter or leaving
' the box ends the edit. RenameTab is raised only when the edited text is not blank. The owner
' must set TabNum so that the events report the right position.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class ucGroupTabHeader

    Public Event DeleteTab(ByVal Sender As Object, e As Integer)
    Public Event MoveRight(ByVal Sender As Object, e As Integer)
    Public Event MoveLeft(ByVal Sender As Object, e As Integer)
    Public Event AddNewTab(ByVal Sender As Object, e As Integer)
    Public Event AddNamedTab(ByVal Sender As Object, Name As String)
    Public Event RenameTab(ByVal Sender As Object, NewName As String)


    ''' <summary>
    ''' Reads and writes the header text directly, with no separate field, so it always returns what
    ''' is currently shown, including a name committed by renaming.
    ''' </summary>
    Public Property TabName As String
        Set(value As String)
            txtHeader.Text = value
        End Set
        Get
            Return txtHeader.Text
        End Get
    End Property

    Private _TabNum As Integer
    ''' <summary>
    ''' Only stored here; nothing in this class changes it, so after tabs are moved or deleted the
    ''' owner has to reassign it or the events will carry a stale number.
    ''' </summary>
    Public Property TabNum As Integer
        Set(value As Integer)
            _TabNum = value
        End Set
        Get
            Return _TabNum
        End Get
    End Property

    Private Sub cmnuAddMultipleTabs_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles cmnuAddMultipleTabs.Click
        Try
            Dim dlg As New winAddTabs
            ' Nothing is raised if the dialog is not confirmed; otherwise AddNamedTab fires once
            ' per name, in the dialog's order.
            If dlg.ShowDialog() Then
                For Each Name As String In dlg.TabNames
                    RaiseEvent AddNamedTab(Me, Name)
                Next
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuDelete_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles cmnuDelete.Click
        RaiseEvent DeleteTab(Me, TabNum)
    End Sub

    Private Sub cmnuMoveLeft_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles cmnuMoveLeft.Click
        RaiseEvent MoveLeft(Me, TabNum)
    End Sub

    Private Sub cmnuMoveRight_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles cmnuMoveRight.Click
        RaiseEvent MoveRight(Me, TabNum)
    End Sub

    Private Sub cmnuNewTab_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles cmnuNewTab.Click
        RaiseEvent AddNewTab(Me, TabNum)
    End Sub

    Private Sub cmnuRename_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles cmnuRename.Click
        Try
            ' Starting from the current name and selecting all of it lets typing replace the name
            ' outright.
            txtRename.Text = txtHeader.Text
            txtHeader.Visibility = Visibility.Hidden
            txtRename.Visibility = Visibility.Visible
            txtRename.Focus()
            txtRename.SelectAll()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both Enter and losing focus end the edit here. Whitespace-only text such as "   " counts as
    ''' empty, so the old name is restored and no event is raised. A non-blank name is shown and
    ''' raised untrimmed, so " Sales " keeps its spaces.
    ''' </summary>
    Private Sub EndRenaming()
        Try
            If txtRename.Text.Trim.Length > 0 Then
                txtHeader.Text = txtRename.Text
                txtHeader.Visibility = Visibility.Visible
                txtRename.Visibility = Visibility.Hidden
                RaiseEvent RenameTab(Me, txtRename.Text)
            Else
                txtRename.Text = txtHeader.Text
                txtHeader.Visibility = Visibility.Visible
                txtRename.Visibility = Visibility.Hidden

            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub txtRename_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtRename.KeyUp
        Try
            ' Only Return commits the edit; other keys just edit the text, and no key cancels the
            ' edit.
            If e.Key = Key.Return Then
                EndRenaming()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtRename_LostFocus(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles txtRename.LostFocus
        EndRenaming()
    End Sub
End Class
