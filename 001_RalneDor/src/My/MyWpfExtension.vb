' Backs the My.Application, My.Computer, My.User, My.Log and My.Windows shortcuts of a WPF
' project, and is compiled only when the project's My type is not Empty. Computer, User, Log and
' Windows each come from a ThreadSafeObjectProvider that keeps one instance per thread, so code on
' two threads gets two separate MyWindows objects and therefore two separate window caches. Each
' window property of MyWindows builds its window on first read through Create__Instance__, keeps
' it in a matching m_ field, and hands back that same object until the property is set to Nothing.
' Setting Nothing clears the field, so the next read builds a fresh window.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider creates its object on the first GetInstance call made on a thread and
        ''' returns that same object to later calls on that thread.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of [MyWindows])
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Application
            Get
                ' Application.Current is the running WPF application object, cast to the project's
                ' own Application class; when no WPF application is running it is Nothing, and so
                ' is the result.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns information for the current Web user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns the Application Log.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Provides access to WPF windows defined in this project.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As [MyWindows]
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' The provider is per thread, so a window cached here on one thread is not seen by
                ' My.Windows on another thread.
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Contains strong typed properties for all of the windows defined in
        ''' this application. For elements in this collection, the objects
        ''' identity should not be assumed to stay constant.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class [MyWindows]

            ''' <summary>
            ''' One table per thread, created by the first window creation on that thread; it is
            ''' keyed by the window types whose constructors are running right now on this thread,
            ''' and its values are unused.
            ''' </summary>
            <Global.System.ThreadStatic()> _
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

            ''' <summary>
            ''' Returns an existing window unchanged. Only a Nothing field causes a new window to be
            ''' built. The type is in the table only while New T() runs, which is what the check
            ''' above relies on.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                ' A cached window is returned as it is, even if that window has already been
                ' closed.
                If instance Is Nothing Then
                    ' If the type is already in the table, this call came from inside that same
                    ' type's constructor, for example MainWindow's constructor reading
                    ' My.Windows.MainWindow; throwing stops it from constructing MainWindow again
                    ' and again. Different types may nest: MainWindow's constructor may read
                    ' My.Windows.winAbout, which adds winAbout next to MainWindow.
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' The type is marked before its constructor runs, so a reentrant read of the
                    ' same type is caught by the check above.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' Removal sits in Finally so a constructor that throws does not leave its
                        ' type marked; otherwise every later read of that window on this thread
                        ' would fail with the InvalidOperationException.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If

            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' Only the cached reference is dropped; the window object itself is neither closed
                ' nor disposed here, so a window that is showing stays open.
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Equals, GetHashCode and ToString just forward to Object; the EditorBrowsable Never
            ''' attribute hides them from IntelliSense.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            ''' <summary>
            ''' Returns the MyWindows type directly rather than calling Object.GetType.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType([MyWindows])
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Worked case: the first read, with m_MainWindow Nothing, builds a MainWindow and
            ''' stores it; later reads return that same object; assigning Nothing clears the field,
            ''' so the next read builds a new one; assigning the cached object again does nothing,
            ''' and assigning any other window throws.
            ''' </summary>
            Public Property MainWindow() As MainWindow
                Get
                    Me.m_MainWindow = Create__Instance__(Me.m_MainWindow)
                    Return Me.m_MainWindow
                End Get
                Set(ByVal value As MainWindow)
                    ' This early return also covers assigning Nothing while the field already
                    ' holds Nothing.
                    If value Is Me.m_MainWindow Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_MainWindow)
                End Set
            End Property
            ''' <summary>
            ''' Hidden from the debugger and IntelliSense; assigning this field directly skips the
            ''' setter's Nothing-only rule and changes the object that later reads return.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerBrowsable(Global.System.Diagnostics.DebuggerBrowsableState.Never), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_MainWindow As MainWindow

            ''' <summary>
            ''' Built on first read and cached in m_winAbout; only Nothing or the cached object can
            ''' be assigned.
            ''' </summary>
            Public Property winAbout() As winAbout
                Get
                    Me.m_winAbout = Create__Instance__(Me.m_winAbout)
                    Return Me.m_winAbout
                End Get
                Set(ByVal value As winAbout)
                    If value Is Me.m_winAbout Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_winAbout)
                End Set
            End Property
            <Global.System.Diagnostics.DebuggerBrowsable(Global.System.Diagnostics.DebuggerBrowsableState.Never), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winAbout As winAbout

            ''' <summary>
            ''' Reading this inside winAddTabs's own constructor throws InvalidOperationException,
            ''' because the type is still marked as under construction.
            ''' </summary>
            Public Property winAddTabs() As winAddTabs
                Get
                    Me.m_winAddTabs = Create__Instance__(Me.m_winAddTabs)
                    Return Me.m_winAddTabs
                End Get
                Set(ByVal value As winAddTabs)
                    If value Is Me.m_winAddTabs Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_winAddTabs)
                End Set
            End Property
            <Global.System.Diagnostics.DebuggerBrowsable(Global.System.Diagnostics.DebuggerBrowsableState.Never), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winAddTabs As winAddTabs

            ''' <summary>
            ''' After Nothing is assigned, the next read yields a different winFind object from the
            ''' one before.
            ''' </summary>
            Public Property winFind() As winFind
                Get
                    Me.m_winFind = Create__Instance__(Me.m_winFind)
                    Return Me.m_winFind
                End Get
                Set(ByVal value As winFind)
                    If value Is Me.m_winFind Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_winFind)
                End Set
            End Property
            <Global.System.Diagnostics.DebuggerBrowsable(Global.System.Diagnostics.DebuggerBrowsableState.Never), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winFind As winFind

            ''' <summary>
            ''' Passing a newly made winIcon to the setter throws ArgumentException; only Nothing or
            ''' the cached object are accepted.
            ''' </summary>
            Public Property winIcon() As winIcon
                Get
                    Me.m_winIcon = Create__Instance__(Me.m_winIcon)
                    Return Me.m_winIcon
                End Get
                Set(ByVal value As winIcon)
                    If value Is Me.m_winIcon Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_winIcon)
                End Set
            End Property
            <Global.System.Diagnostics.DebuggerBrowsable(Global.System.Diagnostics.DebuggerBrowsableState.Never), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winIcon As winIcon

            ''' <summary>
            ''' The cache lives in this thread's MyWindows, so a read from another thread builds its
            ''' own winNoLink.
            ''' </summary>
            Public Property winNoLink() As winNoLink
                Get
                    Me.m_winNoLink = Create__Instance__(Me.m_winNoLink)
                    Return Me.m_winNoLink
                End Get
                Set(ByVal value As winNoLink)
                    If value Is Me.m_winNoLink Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_winNoLink)
                End Set
            End Property
            <Global.System.Diagnostics.DebuggerBrowsable(Global.System.Diagnostics.DebuggerBrowsableState.Never), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winNoLink As winNoLink

            ''' <summary>
            ''' If the winSettings constructor throws, the exception reaches the caller,
            ''' m_winSettings stays Nothing, and the next read tries again.
            ''' </summary>
            Public Property winSettings() As winSettings
                Get
                    Me.m_winSettings = Create__Instance__(Me.m_winSettings)
                    Return Me.m_winSettings
                End Get
                Set(ByVal value As winSettings)
                    If value Is Me.m_winSettings Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_winSettings)
                End Set
            End Property
            <Global.System.Diagnostics.DebuggerBrowsable(Global.System.Diagnostics.DebuggerBrowsableState.Never), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winSettings As winSettings

            ''' <summary>
            ''' The getter writes the field on every read, even when Create__Instance__ just hands
            ''' back the cached object.
            ''' </summary>
            Public Property winSpecialCommand() As winSpecialCommand
                Get
                    Me.m_winSpecialCommand = Create__Instance__(Me.m_winSpecialCommand)
                    Return Me.m_winSpecialCommand
                End Get
                Set(ByVal value As winSpecialCommand)
                    If value Is Me.m_winSpecialCommand Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_winSpecialCommand)
                End Set
            End Property
            <Global.System.Diagnostics.DebuggerBrowsable(Global.System.Diagnostics.DebuggerBrowsableState.Never), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winSpecialCommand As winSpecialCommand
        End Class

    End Module
End Namespace

#End If
