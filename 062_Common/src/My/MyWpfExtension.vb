' Supplies the My namespace entries for a WPF project: My.Application, My.Computer, My.User,
' My.Log and My.Windows, compiled in only when the project's My type is not Empty. Computer, User,
' Log and the MyWindows container each come from a ThreadSafeObjectProvider, which creates the
' object on the first request from the calling thread and returns that same object afterwards.
' MyWindows exposes one lazily built default instance per window type. Reading a property
' constructs the window through Create__Instance__ if its field is empty, and assigning Nothing
' clears the field so the next read builds a fresh window. A thread-static table of types under
' construction stops a window's constructor from reaching its own default instance.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider field holds one object per thread, created on the first GetInstance call
        ''' from that thread. These four fields are the only backing stores for the Computer, User,
        ''' Windows and Log properties below.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        ''' <summary>
        ''' The MyWindows container is itself per thread, so a window reached through My.Windows on
        ''' a worker thread is a different default instance from the one on the UI thread.
        ''' </summary>
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

        ''' <summary>
        ''' Returns the application object for the running application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Application
            Get
                ' Nothing is cached here: every read fetches Application.Current again and casts
                ' it to the project's Application type. If no WPF application is running, Current
                ' is Nothing and Nothing is returned. If Current is an application of some other
                ' type, CType throws InvalidCastException.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' Repeated reads on one thread return the same Computer object, so state stored on
                ' it is shared by all callers on that thread but not across threads.
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns information for the current user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns application log object
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                ' Callers that log from several threads each get their own Log object from the
                ' provider rather than one shared instance.
                Return s_Log.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Provides access to windows added to this project.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' DebuggerHidden on this getter and on each window accessor below means the
                ' debugger does not step into or stop inside these members when code reads
                ' My.Windows.Main and similar.
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Holds one default instance field per window type. Every property follows the same
        ''' pattern, with the getter calling Create__Instance__ and the setter calling
        ''' Dispose__Instance__, so a new window needs its own property and m_ field written the
        ''' same way. Equals, GetHashCode, ToString and GetType carry EditorBrowsable Never, which
        ''' keeps them out of IntelliSense so the member list under My.Windows shows the window
        ''' names.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.CompilerGenerated(), Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' Per-thread set of the window types whose constructor is currently running, keyed by
            ''' Type with Nothing as the value. An initialiser on a ThreadStatic field would run on
            ''' only one thread, so the field starts as Nothing and Create__Instance__ creates the
            ''' table on first use on each thread.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

            ''' <summary>
            ''' Returns instance unchanged when it is already set; otherwise it constructs a new T
            ''' while T is recorded in s_WindowBeingCreated. Trace for Main: the first read passes
            ''' Nothing, Main is added, New Main() runs, the Finally removes Main, and the caller
            ''' stores the result in m_Main, so later reads take the early return. If Main's
            ''' constructor itself reads My.Windows.Main, m_Main is still Nothing because the store
            ''' happens after this call returns. The re-entrant call then finds Main in the table
            ''' and throws instead of recursing without end.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                If instance Is Nothing Then
                    ' A nested call for a different type is allowed. If Main's constructor reads
                    ' My.Windows.Bausteine, Bausteine is added next to Main, built and removed,
                    ' and Main stays recorded until its own constructor finishes.
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' Hashtable.Add throws on a duplicate key, but T cannot be present here: the
                    ' ContainsKey check above rejects it, and a table created just above is empty.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)

                    Try
                        ' The window's constructor runs while T is in the table, and this call is
                        ' the reason T carries the New constraint.
                        Return New T()
                    Finally
                        ' Runs both on success and when the constructor throws. A failed
                        ' construction therefore does not leave T marked as in progress, and the
                        ' next read retries construction instead of reporting a re-entrant access.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    ' An existing default instance is returned without touching the table, so
                    ' every read after the first costs only a Nothing check.
                    Return instance
                End If
            End Function

            ''' <summary>
            ''' Only the caller's field is set to Nothing, through ByRef. The window object itself
            ''' is not closed or disposed here, so code holding its own reference can keep using it,
            ''' and the next property read builds a new instance.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            ''' <summary>
            ''' Parameterless constructor with no extra setup, used by the s_Windows provider when
            ''' it builds the container on first use.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Behaviour is unchanged from Object; the EditorBrowsable Never attribute only hides
            ''' these members from IntelliSense.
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
            ''' Returns MyWindows, which is the same type Object.GetType reports for this
            ''' NotInheritable class, and is hidden from IntelliSense like the members around it.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function


            ''' <summary>
            ''' Reading creates the window on first access and keeps it; setting accepts only
            ''' Nothing or the current instance. Example: My.Windows.BauphaseDetail = Nothing clears
            ''' the field, and the next read constructs a new BauphaseDetail. Assigning any other
            ''' BauphaseDetail object throws ArgumentException.
            ''' </summary>
            Public Property BauphaseDetail() As BauphaseDetail
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Assigning the result back is what caches a newly built window; without it,
                    ' every read would construct another instance.
                    m_BauphaseDetail = Create__Instance__(m_BauphaseDetail)
                    Return m_BauphaseDetail
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As BauphaseDetail)
                    ' Assigning the instance already stored, or Nothing when the field is already
                    ' Nothing, does nothing and skips the checks below.
                    If value Is m_BauphaseDetail Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Passing the field ByRef lets Dispose__Instance__ clear it directly.
                    Dispose__Instance__(m_BauphaseDetail)
                End Set
            End Property
            ''' <summary>
            ''' Public so that the getter, the setter and Dispose__Instance__'s ByRef argument all
            ''' work on one storage slot. It is hidden from IntelliSense so callers use the
            ''' property, the only path that creates the window lazily.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_BauphaseDetail As BauphaseDetail


            ''' <summary>
            ''' BauphaseSelect follows the same pattern as BauphaseDetail, and its field is
            ''' independent, so clearing one window's field leaves the others untouched.
            ''' </summary>
            Public Property BauphaseSelect() As BauphaseSelect
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_BauphaseSelect = Create__Instance__(m_BauphaseSelect)
                    Return m_BauphaseSelect
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As BauphaseSelect)
                    If value Is m_BauphaseSelect Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_BauphaseSelect)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_BauphaseSelect As BauphaseSelect


            ''' <summary>
            ''' After My.Windows.BauphaseSplit = Nothing, the next read yields a different object
            ''' from the one read before, even if the old window is still open.
            ''' </summary>
            Public Property BauphaseSplit() As BauphaseSplit
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_BauphaseSplit = Create__Instance__(m_BauphaseSplit)
                    Return m_BauphaseSplit
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As BauphaseSplit)
                    If value Is m_BauphaseSplit Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_BauphaseSplit)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_BauphaseSplit As BauphaseSplit


            ''' <summary>
            ''' Bausteine, like every window here, needs a public parameterless constructor because
            ''' of the New constraint on Create__Instance__.
            ''' </summary>
            Public Property Bausteine() As Bausteine
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_Bausteine = Create__Instance__(m_Bausteine)
                    Return m_Bausteine
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As Bausteine)
                    If value Is m_Bausteine Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_Bausteine)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_Bausteine As Bausteine


            ''' <summary>
            ''' This window type lives in Common.VB.Dialogs rather than the project root. The
            ''' property, its field and both accessors are all declared with that qualified type.
            ''' </summary>
            Public Property CdMsgBox() As Common.VB.Dialogs.CdMsgBox
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_CdMsgBox = Create__Instance__(m_CdMsgBox)
                    Return m_CdMsgBox
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As Common.VB.Dialogs.CdMsgBox)
                    If value Is m_CdMsgBox Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_CdMsgBox)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_CdMsgBox As Common.VB.Dialogs.CdMsgBox


            ''' <summary>
            ''' Reading DatabaseSelect from DatabaseSelect's own constructor throws
            ''' InvalidOperationException from Create__Instance__, because its type is still
            ''' recorded as under construction.
            ''' </summary>
            Public Property DatabaseSelect() As DatabaseSelect
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_DatabaseSelect = Create__Instance__(m_DatabaseSelect)
                    Return m_DatabaseSelect
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As DatabaseSelect)
                    If value Is m_DatabaseSelect Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_DatabaseSelect)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_DatabaseSelect As DatabaseSelect


            ''' <summary>
            ''' The FindList getter never returns Nothing: it returns either the stored window or a
            ''' newly constructed one, or else the constructor's exception propagates.
            ''' </summary>
            Public Property FindList() As Common.VB.Dialogs.FindList
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_FindList = Create__Instance__(m_FindList)
                    Return m_FindList
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As Common.VB.Dialogs.FindList)
                    If value Is m_FindList Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_FindList)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_FindList As Common.VB.Dialogs.FindList


            ''' <summary>
            ''' If the ImportPositionManuell constructor throws, the field stays Nothing and the
            ''' type is removed from the in-progress table, so the next read tries construction
            ''' again.
            ''' </summary>
            Public Property ImportPositionManuell() As ImportPositionManuell
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_ImportPositionManuell = Create__Instance__(m_ImportPositionManuell)
                    Return m_ImportPositionManuell
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As ImportPositionManuell)
                    If value Is m_ImportPositionManuell Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_ImportPositionManuell)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_ImportPositionManuell As ImportPositionManuell


            ''' <summary>
            ''' Setting KolonneMitarbeiter to a separately created KolonneMitarbeiter is rejected
            ''' with ArgumentException; only the default instance built by the getter is ever stored
            ''' here.
            ''' </summary>
            Public Property KolonneMitarbeiter() As KolonneMitarbeiter
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_KolonneMitarbeiter = Create__Instance__(m_KolonneMitarbeiter)
                    Return m_KolonneMitarbeiter
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As KolonneMitarbeiter)
                    If value Is m_KolonneMitarbeiter Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_KolonneMitarbeiter)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_KolonneMitarbeiter As KolonneMitarbeiter


            ''' <summary>
            ''' Nothing here shows Main. A read only ensures that a constructed instance exists in
            ''' this MyWindows container.
            ''' </summary>
            Public Property Main() As Main
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_Main = Create__Instance__(m_Main)
                    Return m_Main
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As Main)
                    If value Is m_Main Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_Main)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_Main As Main


            ''' <summary>
            ''' The default instance is built with the parameterless constructor, so any setup that
            ''' needs arguments has to be done on the returned object after the read.
            ''' </summary>
            Public Property ModalInteropWindow() As Common.VB.Dialogs.ModalInteropWindow
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_ModalInteropWindow = Create__Instance__(m_ModalInteropWindow)
                    Return m_ModalInteropWindow
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As Common.VB.Dialogs.ModalInteropWindow)
                    If value Is m_ModalInteropWindow Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_ModalInteropWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_ModalInteropWindow As Common.VB.Dialogs.ModalInteropWindow


            ''' <summary>
            ''' Two reads of ProjektAuswahl on one thread with no clearing in between return the
            ''' same object, since the second read passes the stored instance and Create__Instance__
            ''' returns it unchanged.
            ''' </summary>
            Public Property ProjektAuswahl() As ProjektAuswahl
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_ProjektAuswahl = Create__Instance__(m_ProjektAuswahl)
                    Return m_ProjektAuswahl
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As ProjektAuswahl)
                    If value Is m_ProjektAuswahl Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_ProjektAuswahl)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_ProjektAuswahl As ProjektAuswahl


            ''' <summary>
            ''' Setting ProjektBausteineEinfügen to Nothing when no instance exists returns at the
            ''' identity check, so it neither throws nor creates a window.
            ''' </summary>
            Public Property ProjektBausteineEinfügen() As ProjektBausteineEinfügen
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_ProjektBausteineEinfügen = Create__Instance__(m_ProjektBausteineEinfügen)
                    Return m_ProjektBausteineEinfügen
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As ProjektBausteineEinfügen)
                    If value Is m_ProjektBausteineEinfügen Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_ProjektBausteineEinfügen)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_ProjektBausteineEinfügen As ProjektBausteineEinfügen


            ''' <summary>
            ''' ProjektÜbersichtOpt is built on its first read, not when MyWindows is created, so
            ''' its constructor runs only if the window is actually requested.
            ''' </summary>
            Public Property ProjektÜbersichtOpt() As ProjektÜbersichtOpt
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_ProjektÜbersichtOpt = Create__Instance__(m_ProjektÜbersichtOpt)
                    Return m_ProjektÜbersichtOpt
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As ProjektÜbersichtOpt)
                    If value Is m_ProjektÜbersichtOpt Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_ProjektÜbersichtOpt)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_ProjektÜbersichtOpt As ProjektÜbersichtOpt


            ''' <summary>
            ''' Any exception from the Registrierung constructor reaches the caller of this getter
            ''' unchanged, because Create__Instance__ has only a Finally and no Catch.
            ''' </summary>
            Public Property Registrierung() As Registrierung
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_Registrierung = Create__Instance__(m_Registrierung)
                    Return m_Registrierung
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As Registrierung)
                    If value Is m_Registrierung Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_Registrierung)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_Registrierung As Registrierung


            ''' <summary>
            ''' Given any other non-Nothing instance, the setter throws before touching the field,
            ''' so the stored Reorganisation window survives a rejected assignment.
            ''' </summary>
            Public Property Reorganisation() As Reorganisation
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_Reorganisation = Create__Instance__(m_Reorganisation)
                    Return m_Reorganisation
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As Reorganisation)
                    If value Is m_Reorganisation Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_Reorganisation)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_Reorganisation As Reorganisation


            ''' <summary>
            ''' A read of SchlussRechnungCheck on a second thread goes through that thread's own
            ''' MyWindows container from s_Windows, so it builds a separate instance.
            ''' </summary>
            Public Property SchlussRechnungCheck() As SchlussRechnungCheck
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_SchlussRechnungCheck = Create__Instance__(m_SchlussRechnungCheck)
                    Return m_SchlussRechnungCheck
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As SchlussRechnungCheck)
                    If value Is m_SchlussRechnungCheck Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_SchlussRechnungCheck)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_SchlussRechnungCheck As SchlussRechnungCheck


            ''' <summary>
            ''' SQLServerSelect can be read from inside another window's constructor, because the
            ''' in-progress check looks only at SQLServerSelect's own type.
            ''' </summary>
            Public Property SQLServerSelect() As SQLServerSelect
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_SQLServerSelect = Create__Instance__(m_SQLServerSelect)
                    Return m_SQLServerSelect
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As SQLServerSelect)
                    If value Is m_SQLServerSelect Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_SQLServerSelect)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_SQLServerSelect As SQLServerSelect


            ''' <summary>
            ''' m_VersionInfo is public, so code in the assembly that reads the field directly gets
            ''' Nothing until the property has been read once.
            ''' </summary>
            Public Property VersionInfo() As Common.VB.Dialogs.VersionInfo
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_VersionInfo = Create__Instance__(m_VersionInfo)
                    Return m_VersionInfo
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As Common.VB.Dialogs.VersionInfo)
                    If value Is m_VersionInfo Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_VersionInfo)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_VersionInfo As Common.VB.Dialogs.VersionInfo


            ''' <summary>
            ''' As in all the setters, Dispose__Instance__ runs only after both early checks pass,
            ''' so it is reached only with value Nothing while an instance is stored.
            ''' </summary>
            Public Property VelveLorImport() As VelveLorImport
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_VelveLorImport = Create__Instance__(m_VelveLorImport)
                    Return m_VelveLorImport
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As VelveLorImport)
                    If value Is m_VelveLorImport Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_VelveLorImport)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> <Global.System.ThreadStatic()> Public m_VelveLorImport As VelveLorImport

        End Class

    End Module

End Namespace

#End If
