' A custom message box window. The constructor stores the message, button set and image, and sets
' the title. The public styling properties can be changed after construction, and the Loaded
' handler copies them into the text block. On load, the window picks a system icon for the image
' and makes the matching buttons visible. Each button carries its MessageBoxResult in its Tag.
' Clicking one stores that value in Result and sets DialogResult to True, which closes the dialog.
' Changes to the styling properties after Loaded has run are not applied to the displayed text.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class winShowMessage
    Private m_FontSize As Integer = 16
    Private m_FontWeight As FontWeight = FontWeights.Normal
    Private m_ForeGround As Media.Brush = Brushes.Black
    Private m_Owner As Window = Application.Current.MainWindow
    Private m_Button As MessageBoxButton
    Private m_Image As MessageBoxImage
    Private m_Message As String
    ''' <summary>
    ''' Left at its default, MessageBoxResult.None, unless a button is clicked.
    ''' </summary>
    Public Result As MessageBoxResult
    Public Property MyFontSize As Integer
        Get
            Return m_FontSize
        End Get
        Set(value As Integer)
            m_FontSize = value
        End Set
    End Property
    Public Property MyFontWeight As FontWeight
        Get
            Return m_FontWeight
        End Get
        Set(value As FontWeight)
            m_FontWeight = value
        End Set
    End Property
    Public Property MyForeGround As Media.Brush
        Get
            Return m_ForeGround
        End Get
        Set(value As Media.Brush)
            m_ForeGround = value
        End Set
    End Property
    Private Property MyOwner As Window
        Get
            Return m_Owner
        End Get
        Set(value As Window)
            m_Owner = value
        End Set
    End Property
    Public Sub New(ByVal Message As String, Header As String, ByVal Button As MessageBoxButton, ByVal Image As MessageBoxImage)
        InitializeComponent()
        m_Message = Message
        m_Button = Button
        m_Image = Image
        Me.Title = Header
    End Sub
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click, btnYes.Click, btnNo.Click, btnCancel.Click
        Dim Source As Controls.Button = CType(sender, Controls.Button)
        ' The Tag values are assigned in EnableButtons during Loaded, so any button the user can
        ' click already holds its result.
        Result = CType(Source.Tag, MessageBoxResult)
        ' Setting DialogResult closes the modal window and makes ShowDialog return True, which is
        ' what callers check before reading Result.
        Me.DialogResult = True
    End Sub
    Private Sub EnableButtons(ByVal Button As MessageBoxButton)
        btnOK.Tag = MessageBoxResult.OK
        btnYes.Tag = MessageBoxResult.Yes
        btnNo.Tag = MessageBoxResult.No
        btnCancel.Tag = MessageBoxResult.Cancel
        ' Only the buttons for the requested set are made visible here. The others keep the
        ' visibility given to them in the window markup.
        Select Case Button
            Case MessageBoxButton.OK
                btnOK.Visibility = Visibility.Visible
            Case MessageBoxButton.OKCancel
                btnOK.Visibility = Visibility.Visible
                btnCancel.Visibility = Visibility.Visible
            Case MessageBoxButton.YesNo
                btnYes.Visibility = Visibility.Visible
                btnNo.Visibility = Visibility.Visible
            Case MessageBoxButton.YesNoCancel
                btnYes.Visibility = Visibility.Visible
                btnNo.Visibility = Visibility.Visible
                btnCancel.Visibility = Visibility.Visible
        End Select
    End Sub
    Private Function GetMessageBoxImage(ByVal icon As MessageBoxImage) As ImageSource
        ' WPF gives Information the same value as Asterisk, Warning the same as Exclamation, and
        ' Error and Stop the same as Hand. Those names therefore fall into these same cases, while
        ' None gives no image.
        Select Case icon
            Case MessageBoxImage.Asterisk
                Return IconToImageSource(System.Drawing.SystemIcons.Information)
            Case MessageBoxImage.Exclamation
                Return IconToImageSource(System.Drawing.SystemIcons.Warning)
            Case MessageBoxImage.Hand
                Return IconToImageSource(System.Drawing.SystemIcons.Error)
            Case MessageBoxImage.Question
                Return IconToImageSource(System.Drawing.SystemIcons.Question)
            Case Else
                Return Nothing
        End Select
    End Function
    Private Function IconToImageSource(ByVal icon As System.Drawing.Icon) As ImageSource
        ' Int32Rect.Empty converts the whole icon, and the default size options keep the icon's
        ' own pixel size.
        Return Interop.Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
    End Function
    Private Sub winMessage_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        With txtMessage
            .Text = m_Message
            .FontSize = m_FontSize
            .FontWeight = m_FontWeight
            .Foreground = m_ForeGround
        End With
        ' A Nothing source leaves the image control empty when no icon was requested.
        imgMessage.Source = GetMessageBoxImage(m_Image)
        EnableButtons(m_Button)

    End Sub

End Class
