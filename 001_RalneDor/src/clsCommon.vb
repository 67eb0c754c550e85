' Holds shared helpers used across the program: a stored copy of a launch button, checks for
' running processes, a dirty flag that raises IsDirtyChanged, and a formatter for XML attribute
' text. All of its state is Shared, so every caller sees the same copied button and the same dirty
' flag.
Imports System.Drawing
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports System.Security.Principal
Imports System.Security.Permissions
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Controls
Imports System.Text.RegularExpressions

Public Class clsCommon
    ''' <summary>
    ''' Storage behind CopiedButton; Nothing means no button is held.
    ''' </summary>
    Private Shared button As ucLaunchButton

#Region " IsDirty code and Lock"
    Public Shared Event IsDirtyChanged(ByVal Value As Boolean)
    Private Shared m_IsDirty As Boolean
#End Region

#Region "Variables"
    Friend Shared Property CopiedButton() As ucLaunchButton
        Get
            Return button
        End Get
        Set(ByVal value As ucLaunchButton)
            Try
                If value Is Nothing Then
                    button = Nothing
                Else
                    ' A new ucLaunchButton is built and filled property by property, so the stored
                    ' copy is a separate control from the one passed in; only the listed settings
                    ' are carried over.
                    button = New ucLaunchButton
                    With button
                        .UseProgram = value.UseProgram
                        .CommandLineArguments = value.CommandLineArguments
                        .Description = value.Description
                        .FileName = value.FileName
                        .Image = value.Image
                        .PreventDoubleRun = value.PreventDoubleRun
                        .RunAsAdministrator = value.RunAsAdministrator
                        .StartupFolder = value.StartupFolder
                        .SpecialItem = value.SpecialItem
                    End With
                End If
            Catch ex As Exception
                clsError.ShowError(ex)
            End Try
        End Set
    End Property

#End Region

#Region "Functions and Subs - IsRunning"
    ''' <summary>
    ''' Returns the default False when no process matches, when the only match is explorer, or after
    ''' an error has been shown.
    ''' </summary>
    Friend Shared Function IsRunning(ByVal ProgramName As String) As Boolean
        Dim pName As String
        Dim p As Process

        Try
            ' Only the bare name is used, as GetProcessesByName expects; for example
            ' C:\Tools\app.exe gives app.
            pName = Path.GetFileNameWithoutExtension(ProgramName)
            p = Process.GetProcessesByName(pName).FirstOrDefault
            If Not p Is Nothing Then
                'Only process match might be explorer itself
                If Not pName.ToLower = "explorer" Then
                    Return True
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Function

    Friend Shared Function AlreadyRunning() As Boolean
        Try
            ' More than one match is needed because, when this program's process name equals its
            ' product name, its own process is one of the matches.
            Return Process.GetProcessesByName(My.Application.Info.ProductName).Count > 1
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return False
    End Function

#End Region

#Region "Functions and Subs - IsDirty"
    Friend Shared Property IsDirty() As Boolean
        Get
            Return m_IsDirty
        End Get
        Set(ByVal value As Boolean)
            m_IsDirty = value
            ' Raised on every assignment, even when the value does not change.
            RaiseEvent IsDirtyChanged(m_IsDirty)
        End Set
    End Property
#End Region

    Friend Shared Function MakeAttribute(ByVal Name As String, ByVal Value As String) As String
        Dim SanitizedValue As String

        ' Escape turns characters such as <, & and " into XML entities; for example
        ' MakeAttribute("Path", "a&b") returns Path="a&amp;b" followed by a space, so several
        ' results can be joined directly.
        SanitizedValue = System.Security.SecurityElement.Escape(Value)
        Return String.Format("{0}=""{1}"" ", Name, SanitizedValue)
    End Function

End Class
