' Shows an icon image inside a border whose colour marks selection: red when selected and white
' otherwise. The image source can be set but not read back.
Imports System
Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' Interaction logic for ucIconDisplay.xaml
''' </summary>
Public Class ucIconDisplay

    Private m_IsSelected As Boolean
    Friend WriteOnly Property Source() As System.Windows.Media.ImageSource
        Set(ByVal value As System.Windows.Media.ImageSource)
            imgIcon.Source = value
        End Set
    End Property

    Friend Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(ByVal value As Boolean)
            ' The border is repainted on every assignment, even when the value has not changed, so
            ' the colour always matches m_IsSelected.
            Try
                m_IsSelected = value
                If m_IsSelected Then
                    brdOuter.BorderBrush = System.Windows.Media.Brushes.Red
                Else
                    brdOuter.BorderBrush = System.Windows.Media.Brushes.White
                End If
            Catch ex As Exception
                clsError.ShowError(ex)
            End Try
        End Set
    End Property

End Class
