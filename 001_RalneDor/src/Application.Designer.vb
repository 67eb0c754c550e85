Option Strict On
Option Explicit On


Partial Class Application

    <Global.System.Diagnostics.DebuggerHiddenAttribute()> _
    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Dim ApplicationAssemblyInfo As New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly)
            Return ApplicationAssemblyInfo
        End Get
    End Property
End Class
