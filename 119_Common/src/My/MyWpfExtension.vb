' Supplies the My shortcuts for a WPF project: My.Application, My.Computer, My.User, My.Log and
' My.Windows. Computer, User, Log and the MyWindows container each come from a
' ThreadSafeObjectProvider, which creates them lazily, one instance per thread. MyWindows exposes
' one property per window type; the getter creates the window on first access through
' Create__Instance__ and caches it in a public field, while the setter accepts only Nothing, which
' drops the cached reference so that the next access builds a new window. The whole module is
' compiled only when _MyType is not "Empty".
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider keeps a separate instance per thread, so two threads reading My.Windows
        ''' get different MyWindows objects and therefore different cached windows.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Global.IxtaRex.Application
            Get
                ' Casts the running WPF application to the project's own Application type. If
                ' Application.Current is of another type the cast throws an InvalidCastException,
                ' and when Application.Current is Nothing the property returns Nothing.
                Return CType(Global.System.Windows.Application.Current, Global.IxtaRex.Application)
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
        ''' Returns the Application Log object
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Provides access to WPF windows added to this project.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' Returns the MyWindows container belonging to the calling thread, creating it on
                ' that thread's first access.
                Return s_Windows.GetInstance()
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' Because the field is ThreadStatic, each thread has its own table, which starts as
            ''' Nothing; that is why Create__Instance__ creates it on first use.
            ''' </summary>
            <Global.System.ThreadStatic()> _
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                If Instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            ' Without this check, a window constructor that reads its own
                            ' My.Windows property would call New T() again and recurse without
                            ' end. Only the same type is blocked, so one window's constructor can
                            ' still create a window of a different type.
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    ' Hashtable.Add would throw on a duplicate key, but the check above already
                    ' rules that out on this thread.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try

                Else
                    Return Instance
                End If
            End Function
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' Only clears the caller's reference through ByRef; the window itself is not
                ' closed here, so the setters merely forget the cached instance.
                instance = Nothing
            End Sub
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
            End Sub
            ''' <summary>
            ''' These overrides add no behaviour of their own; marked EditorBrowsable Never, they
            ''' keep the Object members out of IntelliSense on My.Windows. The Friend GetType
            ''' overload below always returns MyWindows for callers inside the project.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Pattern shared by every window property below: the getter creates the window on
            ''' first access and returns the cached one afterwards, and the setter returns at once
            ''' for the same instance, throws ArgumentException for any other non-Nothing value, and
            ''' otherwise clears the cache.
            ''' </summary>
            Public Property CdMsgBox() As Global.Common.VB.Dialogs.CdMsgBox
                Get
                    Me.m_CdMsgBox = Create__Instance__(Of Global.Common.VB.Dialogs.CdMsgBox)(Me.m_CdMsgBox)
                    Return Me.m_CdMsgBox
                End Get
                Set(ByVal value As Global.Common.VB.Dialogs.CdMsgBox)
                    If value Is Me.m_CdMsgBox Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_CdMsgBox)
                End Set
            End Property
            ''' <summary>
            ''' Assigning this public field directly bypasses the setter's Nothing-only check.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_CdMsgBox As Global.Common.VB.Dialogs.CdMsgBox

            ''' <summary>
            ''' Same lazy pattern; after this property is set to Nothing, the next read constructs a
            ''' new window of this type.
            ''' </summary>
            Public Property CalvarioNews() As Global.Windows.CalvarioNews
                Get
                    Me.m_CalvarioNews = Create__Instance__(Of Global.Windows.CalvarioNews)(Me.m_CalvarioNews)
                    Return Me.m_CalvarioNews
                End Get
                Set(ByVal value As Global.Windows.CalvarioNews)
                    If value Is Me.m_CalvarioNews Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_CalvarioNews)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_CalvarioNews As Global.Windows.CalvarioNews

            ''' <summary>
            ''' Reading this property from inside the constructor of this window type throws the
            ''' InvalidOperationException from Create__Instance__.
            ''' </summary>
            Public Property Kalender() As Global.Windows.Kalender
                Get
                    Me.m_Kalender = Create__Instance__(Of Global.Windows.Kalender)(Me.m_Kalender)
                    Return Me.m_Kalender
                End Get
                Set(ByVal value As Global.Windows.Kalender)
                    If value Is Me.m_Kalender Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_Kalender)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_Kalender As Global.Windows.Kalender

            ''' <summary>
            ''' The cached instance keeps being returned, even after the window has been closed,
            ''' until the property is set to Nothing.
            ''' </summary>
            Public Property MainWindow() As Global.Windows.MainWindow
                Get
                    Me.m_MainWindow = Create__Instance__(Of Global.Windows.MainWindow)(Me.m_MainWindow)
                    Return Me.m_MainWindow
                End Get
                Set(ByVal value As Global.Windows.MainWindow)
                    If value Is Me.m_MainWindow Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_MainWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_MainWindow As Global.Windows.MainWindow

            ''' <summary>
            ''' Same pattern for this type; its field belongs to one MyWindows instance and
            ''' therefore to one thread.
            ''' </summary>
            Public Property Test() As Global.Windows.Test
                Get
                    Me.m_Test = Create__Instance__(Of Global.Windows.Test)(Me.m_Test)
                    Return Me.m_Test
                End Get
                Set(ByVal value As Global.Windows.Test)
                    If value Is Me.m_Test Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_Test)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_Test As Global.Windows.Test

            ''' <summary>
            ''' Same pattern; any new window type needs its own property and public field written
            ''' this way to appear under My.Windows.
            ''' </summary>
            Public Property ZeitraumAuswahl() As Global.Common.VB.Dialogs.ZeitraumAuswahl
                Get
                    Me.m_ZeitraumAuswahl = Create__Instance__(Of Global.Common.VB.Dialogs.ZeitraumAuswahl)(Me.m_ZeitraumAuswahl)
                    Return Me.m_ZeitraumAuswahl
                End Get
                Set(ByVal value As Global.Common.VB.Dialogs.ZeitraumAuswahl)
                    If value Is Me.m_ZeitraumAuswahl Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Me.m_ZeitraumAuswahl)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_ZeitraumAuswahl As Global.Common.VB.Dialogs.ZeitraumAuswahl

        End Class

    End Module
End Namespace

#End If
