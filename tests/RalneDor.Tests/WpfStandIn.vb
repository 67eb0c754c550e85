' Stand-in for WPF's PresentationFramework, for tests under Mono only: Mono has no WPF, and clsCommon
' keeps its copied button in a field of type ucLaunchButton, whose base class is WPF's UserControl.
' When Mono cannot find PresentationFramework, this answers with an assembly that holds an empty
' System.Windows.Controls.UserControl, so that clsCommon loads. No WPF code runs through it. It is
' installed before any test runs, since Mono remembers an assembly that it once failed to find.
Imports System.Reflection
Imports System.Reflection.Emit
Imports Xunit.Abstractions
Imports Xunit.Sdk

<Assembly: Xunit.TestFramework("RalneDor.Tests.WpfStandInFramework", "RalneDor.Tests")>

Public Class WpfStandInFramework
    Inherits XunitTestFramework

    Private Shared m_StandIn As Assembly

    Public Sub New(MessageSink As IMessageSink)
        MyBase.New(MessageSink)
        If m_StandIn IsNot Nothing OrElse Type.GetType("Mono.Runtime") Is Nothing Then Exit Sub
        Dim builder As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("PresentationFramework"), AssemblyBuilderAccess.Run)
        builder.DefineDynamicModule("PresentationFramework").DefineType("System.Windows.Controls.UserControl", TypeAttributes.Public).CreateType()
        m_StandIn = builder
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender As Object, e As ResolveEventArgs) If(e.Name.StartsWith("PresentationFramework,"), m_StandIn, Nothing)
    End Sub
End Class
