' Holds the display settings passed to ShowMessage; each starts at the same default that
' winShowMessage itself uses.
Imports System.Windows
Imports System.Windows.Media

Public Class ShowMessageOptions
    Public Property MyFontSize As Integer = 16
    Public Property MyFontWeight As FontWeight = FontWeights.Normal
    Public Property MyForeGround As Media.Brush = Brushes.Black
    Public Property MyOwner As Window = Application.Current.MainWindow
End Class
