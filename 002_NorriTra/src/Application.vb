Imports System.Windows

''' <summary>
''' Empty body; the Info property is on RalneDor's Application class.
''' </summary>
Class Application
    Inherits System.Windows.Application

End Class
