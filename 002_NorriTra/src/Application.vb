Imports System.Windows

''' <summary>
''' Empty body; the Info property is added by the partial class.
''' </summary>
Class Application
    Inherits System.Windows.Application

End Class
