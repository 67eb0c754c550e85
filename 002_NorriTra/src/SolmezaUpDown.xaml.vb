' Code-behind for an integer spin box that keeps a value between Minimum and Maximum, defaulting
' to 1 in the range 0 to 999. Keystrokes are filtered before they reach the text box, edits that
' get through are checked in TextChanged, and the up and down buttons step by one. All of these
' write through the Value property, which also rewrites the text box. Changing Minimum or Maximum
' leaves the current value as it is until it is next typed or stepped.
Imports System.Windows.Controls
Public Class SolmezaUpDown

    Private m_Maximum As Integer = 999
    Private m_Minimum As Integer = 0
    Private m_Value As Integer = 1
    Public Property Maximum() As Integer
        Get
            Return m_Maximum
        End Get
        Set(ByVal Value As Integer)
            m_Maximum = Value
        End Set
    End Property
    Public Property Minimum() As Integer
        Get
            Return m_Minimum
        End Get
        Set(ByVal Value As Integer)
            m_Minimum = Value
        End Set
    End Property
    Public Property Value() As Integer
        Get
            Return m_Value
        End Get
        Set(ByVal Value As Integer)
            m_Value = Value
            txtUpDown.Text = m_Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Runs on PreviewKeyDown, so rejected keys never reach the text box. With Ctrl held every key
    ''' passes, such as Ctrl+V, and TextChanged then rejects bad pasted text. Up and Down step the
    ''' value but leave AllowInput False, so the arrow key itself is swallowed.
    ''' </summary>
    Private Sub txtUpDown_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles txtUpDown.PreviewKeyDown
        Dim AllowInput As Boolean = False
        If My.Computer.Keyboard.CtrlKeyDown Then
            AllowInput = True
        Else
            Select Case e.Key
                Case Windows.Input.Key.Back, Windows.Input.Key.Left, Windows.Input.Key.Right,
                 Windows.Input.Key.D0, Windows.Input.Key.NumPad0,
                 Windows.Input.Key.D1, Windows.Input.Key.NumPad1,
                 Windows.Input.Key.D2, Windows.Input.Key.NumPad2,
                 Windows.Input.Key.D3, Windows.Input.Key.NumPad3,
                 Windows.Input.Key.D4, Windows.Input.Key.NumPad4,
                 Windows.Input.Key.D5, Windows.Input.Key.NumPad5,
                 Windows.Input.Key.D6, Windows.Input.Key.NumPad6,
                 Windows.Input.Key.D7, Windows.Input.Key.NumPad7,
                 Windows.Input.Key.D8, Windows.Input.Key.NumPad8,
                 Windows.Input.Key.D9, Windows.Input.Key.NumPad9
                    AllowInput = True
                Case Windows.Input.Key.Up
                    btnUp_Click(Nothing, Nothing)
                Case Windows.Input.Key.Down
                    btnDown_Click(Nothing, Nothing)
                Case Else
                    AllowInput = False
            End Select
        End If
        If AllowInput = False Then e.Handled = True
    End Sub

    Private Sub txtUpDown_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtUpDown.TextChanged
        ' Text that is empty, non-numeric or out of range restores the last accepted value. For
        ' example, with Maximum 999 and value 100, typing a fourth digit brings back "100". The
        ' number is rounded as a Double, so one too large for an Integer is out of range too.
        If IsNumeric(txtUpDown.Text) Then
            Dim iVal As Double = Math.Round(CDbl(txtUpDown.Text))
            If iVal >= m_Minimum AndAlso iVal <= m_Maximum Then
                Value = iVal
            Else
                Value = m_Value
            End If
        Else
            Value = m_Value
        End If
    End Sub

    Private Sub btnDown_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnDown.Click
        ' Stops at Minimum: with Minimum 0, a press at value 0 does nothing, while value 5 becomes
        ' 4.
        If m_Value > m_Minimum Then
            Value = m_Value - 1
        End If
    End Sub

    Private Sub btnUp_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnUp.Click
        ' Likewise stops at Maximum, so with the default 999 stepping never takes the value past
        ' it.
        If m_Value < m_Maximum Then
            Value = m_Value + 1
        End If
    End Sub
End Class
