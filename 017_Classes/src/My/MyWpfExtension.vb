' Exposes the My shortcuts for a WPF project. Application casts the running application object,
' while Computer, User, Log and Windows each come from a provider that creates the object on first
' request. Window access goes through MyWindows. Its shared create method builds a window only
' when the stored reference is empty, and refuses a nested request for a window type that is still
' being constructed on the same thread. Its dispose method clears the stored reference.
Namespace My
    ''' <summary>
    ''' Supplies the My.Application, My.Computer, My.User, My.Log and My.Windows shortcuts for a WPF
    ''' project.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider hands out one instance per thread.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

        ''' <summary>
        ''' Returns Nothing when Application.Current is Nothing, and throws when it is of another
        ''' application type.
        ''' </summary>
        Friend ReadOnly Property Application() As Global.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance
            End Get
        End Property

        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance
            End Get
        End Property

        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance
            End Get
        End Property

        ''' <summary>
        ''' Windows comes from its own provider, so MyWindows is created per thread like the other
        ''' shortcuts.
        ''' </summary>
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()>
            Get
                Return s_Windows.GetInstance
            End Get
        End Property

        ''' <summary>
        ''' MyGroupCollection gives My.Windows one property per Window type; each is created and
        ''' cleared through the two methods below.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
        <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")>
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' Because this field is ThreadStatic, the guard against re-entrant creation is kept
            ''' per thread.
            ''' </summary>
            <Global.System.ThreadStatic()>
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

            ''' <summary>
            ''' Returns the given instance unchanged when it is set. Otherwise it marks T as under
            ''' construction, builds a new T, and removes the mark in Finally, so a constructor that
            ''' throws does not leave T blocked. For example, if Window1's constructor reads
            ''' My.Windows.Window1, the inner call finds Window1 already marked and throws instead
            ''' of recursing.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()>
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                If Instance Is Nothing Then
                    ' The table starts as Nothing on every thread, so each thread creates its own
                    ' table on first use.
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) = True Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' Only the key matters. The check above guarantees it is absent, so Add cannot
                    ' fail on a duplicate here.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        ' Constructors of different window types may nest. If Window1's
                        ' constructor touches Window2, both types are marked until each
                        ' constructor returns.
                        Return New T()
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return Instance
                End If
            End Function

            ''' <summary>
            ''' The reference is passed ByRef, so setting it reaches the caller's storage. This
            ''' method does not close or otherwise touch the window object.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()>
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' Clearing the reference makes the next access create a new window.
                instance = Nothing
            End Sub

            ''' <summary>
            ''' A public parameterless constructor lets the provider behind Windows create this
            ''' class.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.DebuggerHidden()>
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Equals, GetHashCode and ToString only defer to Object. They exist to carry the
            ''' attribute that hides them from the editor.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function

            ''' <summary>
            ''' Returns the MyWindows type directly instead of asking the runtime. Being Friend, it
            ''' is visible only inside this assembly.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function
        End Class
    End Module
End Namespace
