' Gathers application-wide helpers for the WPF project. The My modules expose the running
' Application, Computer, User, Log and a MyWindows group, each fetched from a provider that
' creates the object on first access, plus a lazily built ResourceManager and the Settings default
' instance. MyWindows builds window instances through Create__Instance__ and clears them through
' Dispose__Instance__, and it guards against a window that reaches for itself while its
' constructor runs. GlobalFunctions has no fields and offers shared helpers: reading a type name
' from an XML file, mapping a file extension to an icon pack URI, and stripping characters not
' allowed in file names.
Imports System.IO
Imports System.Xml
Imports Common.VB.Classes

Namespace My
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MyWpfExtension
        ''' <summary>
        ''' Each provider builds its object on the first GetInstance call and returns the stored one
        ''' on later calls from the same thread, so the properties below create nothing until they
        ''' are read.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

        Friend ReadOnly Property Application() As Application
            Get
                ' Application.Current is cast to the project's Application class: it is Nothing
                ' when no WPF application is running, and an Application of another type makes the
                ' cast throw.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()>
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
        <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")>
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' ThreadStatic gives each thread its own table of window types whose constructor is
            ''' currently running; it starts as Nothing and is created on first use below.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Hashtable

            <Global.System.Diagnostics.DebuggerHidden()>
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                Dim window As T
                If Instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' If the constructor of T reads the same My.Windows entry, the stored
                        ' instance is still Nothing and the type is already recorded, so this
                        ' throws instead of recursing into another New T.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Hashtable()
                    End If
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        window = New T()
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    window = Instance
                End If
                Return window
            End Function

            <Global.System.Diagnostics.DebuggerHidden()>
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Sub New()
                MyBase.New()
            End Sub

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode()
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Friend Shadows Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function ToString() As String
                Return MyBase.ToString()
            End Function
        End Class
    End Module
End Namespace

Namespace My.Resources
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The manager for base name Resources in this assembly is created on first read;
                ' there is no lock, so concurrent first reads may each build one and the last
                ' assignment is kept.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary>
        '  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace

Namespace My
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

Friend Class GlobalFunctions

    Public Shared Function GetCADType(ByVal FilePath As String) As String
        Dim obDokument As New XmlDocument
        Try
            ' A missing file or malformed XML throws here, and the outer Catch turns it into
            ' String.Empty.
            obDokument.Load(FilePath)
            Dim resp As XmlNode = obDokument.SelectSingleNode("/")
            ' Selecting / yields the document node, so the loop visits only top-level nodes such
            ' as the XML declaration, comments and the root element, never their descendants.
            For z = 0 To resp.ChildNodes.Count
                Dim neustring As String
                ' Only element nodes have a non-Nothing Attributes collection, so other node kinds
                ' are skipped.
                If resp.ChildNodes(z).Attributes IsNot Nothing Then
                    Try
                        ' When the element has no type attribute, Attributes("type") is Nothing
                        ' and .Value throws; the inner Catch swallows that and the loop moves on
                        ' to the next child.
                        neustring = resp.ChildNodes(z).Attributes("type").Value
                        ' Only the text after the last dot is kept when that dot lies beyond index
                        ' 1: "Cad.Model.Part" becomes "Part", while "A.B" (dot at index 1) is
                        ' returned unchanged.
                        If neustring.LastIndexOf(".") > 1 Then
                            Dim IsVar = neustring.Substring(0, neustring.LastIndexOf("."))
                            neustring = neustring.Substring(neustring.LastIndexOf(".") + 1)
                        End If
                        ' The first node that carries a type attribute decides the result; later
                        ' nodes are not examined.
                        Return neustring
                    Catch ex As Exception

                    End Try
                End If
            Next
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' ermittelt das Bild für den angegebenen Dateityp
    ''' </summary>
    ''' <param name="pstrFileNameExtension">Dateityp als Dateiendung</param>
    ''' <returns>Bild-Pfad als String</returns>
    Public Shared Function GetImageSource(ByVal pstrFileNameExtension As String) As String
        Dim strNoImageFound As String = "/WinArchiv;component/Graphics/question_32.png"
        Try
            ' Select Case True tests the cases from top to bottom and the first true one wins;
            ' matching uses the upper-cased suffix, so ".pdf", "pdf" and "Plan.PDF" all give the
            ' PDF icon, and "DOCX" needs its own clause because it does not end with "DOC".
            Select Case True
                Case pstrFileNameExtension.ToUpper.EndsWith("DOC"), pstrFileNameExtension.ToUpper.EndsWith("DOCX")
                    Return "/WinArchiv;component/Graphics/word_32.png"
                Case pstrFileNameExtension.ToUpper.EndsWith("PDF")
                    Return "/WinArchiv;component/Graphics/pdf_32.png"
                Case pstrFileNameExtension.ToUpper.EndsWith("RTF")
                    Return "/WinArchiv;component/Graphics/rtf_32.png"
                Case pstrFileNameExtension.ToUpper.EndsWith("MP3")
                    Return "/WinArchiv;component/Graphics/mp3_32.png"
                Case pstrFileNameExtension.ToUpper.EndsWith("MSG")
                    Return "/WinArchiv;component/Graphics/outlook_32.png"
                Case pstrFileNameExtension.ToUpper.EndsWith("WMA")
                    Return "/WinArchiv;component/Graphics/wma_32.png"
                Case pstrFileNameExtension.ToUpper.EndsWith("M4A")
                    Return "/WinArchiv;component/Graphics/m4a_32.png"
                ' Any extension ending in LL matches here, for example "xll" as well as "ll".
                Case pstrFileNameExtension.ToUpper.EndsWith("LL")
                    Return "/WinArchiv;component/Graphics/ListLabel.png"
                Case pstrFileNameExtension.ToUpper.EndsWith("JPG")
                    Return "/WinArchiv;component/Graphics/jpg_32.png"
                Case pstrFileNameExtension.ToUpper.EndsWith("PNG")
                    Return "/WinArchiv;component/Graphics/png_32.png"
                Case pstrFileNameExtension.ToUpper.EndsWith("BMP")
                    Return "/WinArchiv;component/Graphics/bmp_32.png"
                Case Else
                    Return strNoImageFound
            End Select
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return strNoImageFound
        End Try
    End Function
    ''' <summary>
    ''' Entfernt die Zeichen, die im Dateinamen nicht zulässig sind
    ''' </summary>
    ''' <param name="pstrCheck">Zu prüfende Zeichenfolge</param>
    ''' <returns>Boolean ob Zeichen entfernt wurden</returns>
    Public Shared Function RemoveInvalidChars(ByRef pstrCheck As String) As Boolean
        Dim listInvalidChars = IO.Path.GetInvalidFileNameChars
        Dim listInvalidPathChars = IO.Path.GetInvalidPathChars
        Dim listZusatzchars As String() = {"(", ")"}
        Dim blnChangeMe As Boolean = False
        For Each [char] As Char In IO.Path.GetInvalidFileNameChars
            Dim strChar = [char].ToString
            ' The flag is set only when a character actually occurs, so the return value tells
            ' whether pstrCheck changed; characters are deleted, not replaced, so the text can
            ' shrink to empty.
            If pstrCheck.Contains(strChar) Then
                pstrCheck = pstrCheck.Replace(strChar, String.Empty)
                blnChangeMe = True
            End If
        Next
        For Each [char] As Char In IO.Path.GetInvalidPathChars
            Dim strChar = [char].ToString
            If pstrCheck.Contains(strChar) Then
                pstrCheck = pstrCheck.Replace(strChar, String.Empty)
                blnChangeMe = True
            End If
        Next
        ' Parentheses are removed too, although Windows file names allow them: "Plan (A)?.pdf"
        ' loses "?" in the first loop and both parentheses here, ending as "Plan A.pdf" with True
        ' returned.
        For Each strChar As String In listZusatzchars
            If pstrCheck.Contains(strChar) Then
                pstrCheck = pstrCheck.Replace(strChar, String.Empty)
                blnChangeMe = True
            End If
        Next

        ' Because pstrCheck is ByRef, the caller's variable holds the cleaned text afterwards; a
        ' Nothing argument throws at the first Contains, since nothing here catches it.
        Return blnChangeMe
    End Function

End Class
