' Shows a message in a modal winShowMessage dialog and returns the MessageBoxResult of the button
' the user clicked. Overloads without a Header use the executing assembly's name as the window
' title. Overloads that take Options pass the window through SetOptions, which sets the owner and
' text styling; the others set the owner to the application's main window. The result stays None
' unless ShowDialog returns True, which the dialog does only after a button click.
Imports System.Reflection
Imports System.Windows

Module modShowMessage
    Public Function ShowMessage(ByVal Message As String) As MessageBoxResult
        Dim Result As MessageBoxResult = MessageBoxResult.None
        Dim winMess As New winShowMessage(Message, Assembly.GetExecutingAssembly.GetName.Name, MessageBoxButton.OK, MessageBoxImage.None)
        winMess.Owner = Application.Current.MainWindow
        ' ShowDialog returns a Nullable Boolean, so closing the window from its title bar gives
        ' False and the caller receives MessageBoxResult.None.
        If winMess.ShowDialog = True Then Result = winMess.Result
        Return Result
    End Function
    ''' <summary>
    ''' Options must not be Nothing, because SetOptions reads its members directly and would throw.
    ''' </summary>
    Public Function ShowMessage(ByVal Message As String, ByVal Options As ShowMessageOptions) As MessageBoxResult
        Dim Result As MessageBoxResult = MessageBoxResult.None
        Dim winMess As New winShowMessage(Message, Assembly.GetExecutingAssembly.GetName.Name, MessageBoxButton.OK, MessageBoxImage.None)
        ' Styling has to be applied before ShowDialog, because the dialog copies these values into
        ' its controls only in its Loaded handler.
        Call SetOptions(winMess, Options)
        If winMess.ShowDialog = True Then Result = winMess.Result
        Return Result
    End Function
    Public Function ShowMessage(ByVal Message As String, ByVal Buttons As MessageBoxButton, ByVal Image As MessageBoxImage) As MessageBoxResult
        Dim Result As MessageBoxResult = MessageBoxResult.None
        Dim winMess As New winShowMessage(Message, Assembly.GetExecutingAssembly.GetName.Name, Buttons, Image)
        winMess.Owner = Application.Current.MainWindow
        If winMess.ShowDialog = True Then Result = winMess.Result
        Return Result
    End Function
    Public Function ShowMessage(ByVal Message As String, ByVal Header As String, ByVal Buttons As MessageBoxButton, ByVal Image As MessageBoxImage) As MessageBoxResult
        Dim Result As MessageBoxResult = MessageBoxResult.None
        Dim winMess As New winShowMessage(Message, Header, Buttons, Image)
        winMess.Owner = Application.Current.MainWindow
        If winMess.ShowDialog = True Then Result = winMess.Result
        Return Result
    End Function
    Public Function ShowMessage(ByVal Message As String, ByVal Header As String, ByVal Buttons As MessageBoxButton, ByVal Image As MessageBoxImage, ByVal Options As ShowMessageOptions) As MessageBoxResult
        Dim Result As MessageBoxResult = MessageBoxResult.None
        Dim winMess As New winShowMessage(Message, Header, Buttons, Image)
        Call SetOptions(winMess, Options)
        If winMess.ShowDialog = True Then Result = winMess.Result
        Return Result
    End Function
    Private Sub SetOptions(ByVal WinMess As winShowMessage, ByVal Options As ShowMessageOptions)
        ' MyOwner was read from Application.Current.MainWindow when the options object was
        ' created, not when the message is shown.
        WinMess.Owner = Options.MyOwner
        WinMess.MyFontSize = Options.MyFontSize
        WinMess.MyFontWeight = Options.MyFontWeight
        WinMess.MyForeGround = Options.MyForeGround
    End Sub
End Module
