' A dialog that asks which tab a button should move to. The constructor only stores the button
' name, the current tab and the tab names, and the Loaded handler shows them, listing every tab
' except the current one. OK is enabled only while a tab is selected. SelectedTab is set only when
' OK is pressed and stays Nothing after Cancel.
Imports System.Windows
Imports System.Windows.Controls

Public Class winMoveToTab

    Private m_ButtonName As String
    Private m_FromTab As String
    Private m_TabList As List(Of String)
    Private m_SelectedTab As String

    Public ReadOnly Property SelectedTab As String
        Get
            Return m_SelectedTab
        End Get
    End Property

    Public Sub New(ButtonName As String, FromTab As String, TabList As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_ButtonName = ButtonName
        m_FromTab = FromTab
        m_TabList = TabList

    End Sub

    Private Sub winMoveToTab_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.txtButton.Text = m_ButtonName
        Me.txtTab.Text = m_FromTab

        For n As Integer = 0 To m_TabList.Count - 1

            Dim TabItm As New ListBoxItem
            TabItm.Content = m_TabList(n)

            ' Content is an Object, so this is a string comparison done at run time, and every
            ' entry equal to FromTab is left out.
            If TabItm.Content <> m_FromTab Then
                Me.lstTabs.Items.Add(TabItm)
            End If

        Next

    End Sub

    Private Sub lstTabs_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstTabs.SelectionChanged

        ' SelectedIndex is -1 when nothing is selected, and that keeps OK disabled.
        Me.btnOK.IsEnabled = Me.lstTabs.SelectedIndex > -1

    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        ' SelectedItem is always a ListBoxItem because Loaded adds only those, and OK can only be
        ' clicked while one is selected.
        m_SelectedTab = CStr(Me.lstTabs.SelectedItem.Content)
        Me.DialogResult = True

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click

        Me.DialogResult = False

    End Sub
End Class
