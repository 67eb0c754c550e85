' Code-behind for an on/off switch control that shows one of two buttons and labels, and colours
' its dock green when on and red when off. A button click goes through SetOn or SetOff and then
' raises Click followed by Checked or Unchecked. Setting IsChecked from code changes the same
' visuals without raising any event. m_IsChecked is written only by SetOn and SetOff, so it always
' matches what is shown.
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class SolmezaSwitch

    Public Delegate Sub CheckedEventHandler(ByVal Sender As Object)
    Public Delegate Sub UncheckedEventHandler(ByVal Sender As Object)
    Public Delegate Sub ClickEventHandler(ByVal Sender As Object)

    Public Event Checked As CheckedEventHandler
    Public Event Unchecked As UncheckedEventHandler
    Public Event Click As ClickEventHandler

    Private m_IsChecked As Boolean
    Private m_Header As String
    Public Property IsChecked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(ByVal values As Boolean)
            If values = True Then
                SetOn()
            Else
                SetOff()
            End If
        End Set
    End Property

    Public Property Header() As String
        Get
            Return m_Header
        End Get
        Set(ByVal value As String)
            m_Header = value
            txtHeader.Text = value
        End Set
    End Property

    Private Sub btnOn_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnOn.Click
        SetOn()
        RaiseEvent Click(Me)
        RaiseEvent Checked(Me)
    End Sub

    Private Sub btnOff_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnOff.Click
        SetOff()
        RaiseEvent Click(Me)
        RaiseEvent Unchecked(Me)
    End Sub

    ''' <summary>
    ''' While the switch is on, only the off button stays visible, so a click always moves the
    ''' switch to the other state. The state field is set last, after the visuals.
    ''' </summary>
    Private Sub SetOn()
        btnOn.Visibility = Windows.Visibility.Hidden
        btnOff.Visibility = Windows.Visibility.Visible
        txtOn.Visibility = Windows.Visibility.Visible
        txtOff.Visibility = Windows.Visibility.Hidden
        dock.Background = Brushes.Green
        m_IsChecked = True
    End Sub

    Private Sub SetOff()
        btnOn.Visibility = Windows.Visibility.Visible
        btnOff.Visibility = Windows.Visibility.Hidden
        txtOn.Visibility = Windows.Visibility.Hidden
        txtOff.Visibility = Windows.Visibility.Visible
        dock.Background = Brushes.Red
        m_IsChecked = False
    End Sub
End Class
