' Remembers a WPF window's position, size and WindowState as five space-separated numbers stored
' under the control name "Window". The values live in private fields that MapFromView or Load fill
' and that MapToView or Save write out; XmlConvert keeps the text independent of culture. Load
' corrects the values against the virtual screen before they are applied.
Imports System.Windows
Imports System.Xml

Namespace Common.Classes.ViewStateManager
Public Class WindowViewState
    Inherits ViewStateBase

#Region "Member WindowDimensions"
    Private _WindowTop As Double = 0
    Private Property WindowTop() As Double
        Get
            Return _WindowTop
        End Get
        Set(ByVal value As Double)
            _WindowTop = value
        End Set
    End Property

    Private _WindowLeft As Double = 0
    Private Property WindowLeft() As Double
        Get
            Return _WindowLeft
        End Get
        Set(ByVal value As Double)
            _WindowLeft = value
        End Set
    End Property

    Private _WindowWidth As Double = 0
    Private Property WindowWidth() As Double
        Get
            Return _WindowWidth
        End Get
        Set(ByVal value As Double)
            _WindowWidth = value
        End Set
    End Property

    Private _WindowHeight As Double = 0
    Private Property WindowHeight() As Double
        Get
            Return _WindowHeight
        End Get
        Set(ByVal value As Double)
            _WindowHeight = value
        End Set
    End Property

    Private _WindowState As WindowState = Windows.WindowState.Normal
    Private Property WindowState() As WindowState
        Get
            Return _WindowState
        End Get
        Set(ByVal value As WindowState)
            _WindowState = value
        End Set
    End Property
#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The control name is fixed as "Window" and serves only as the settings key, since MapToView
    ''' and MapFromView cast the element they are given to Window directly.
    ''' </summary>
    Public Sub New(ByVal pstrViewName As String, ByVal pSettings As Interfaces.ISettings)
        MyBase.New(pstrViewName, "Window", pSettings)
    End Sub

    Public Overrides Sub Load()
        Dim objWindowDimensions As Object = Nothing

        objWindowDimensions = Settings.ReadSetting(ViewName, ControlName, GetType(String))
        If Not IsNothing(objWindowDimensions) Then
            Dim strWindowDimensions As String = CStr(objWindowDimensions)
            If Not String.IsNullOrEmpty(strWindowDimensions) Then
                ' Same order as Save: left, top, width, height, then the WindowState as an
                ' integer.
                Dim Values As String() = strWindowDimensions.Split()

                WindowLeft = XmlConvert.ToDouble(Values(0))
                WindowTop = XmlConvert.ToDouble(Values(1))
                WindowWidth = XmlConvert.ToDouble(Values(2))
                WindowHeight = XmlConvert.ToDouble(Values(3))

                WindowState = CType(XmlConvert.ToInt32(Values(4)), WindowState)
            End If
        End If

        ' The size is capped before moving, so MoveIntoView works with the reduced size. This also
        ' runs when nothing is stored, so it adjusts values from MapFromView or the zero defaults.
        SizeToFit()
        MoveIntoView()
    End Sub

    Public Overrides Sub MapToView(ByVal pDestView As FrameworkElement)
        Dim w As Window = CType(pDestView, Window)

        'Fensterposition wiederherstellen
        w.Left = WindowLeft
        w.Top = WindowTop

        'Fenstergröße wiederherstellen
        w.Width = WindowWidth
        w.Height = WindowHeight

        'Fensterzustand Normal/Maximiert wiederherstellen
        w.WindowState = WindowState
    End Sub

    Public Overrides Sub MapFromView(ByVal pSourceView As FrameworkElement)
        Dim win As Window = CType(pSourceView, Window)

        WindowHeight = win.Height
        WindowWidth = win.Width
        WindowTop = win.Top
        WindowLeft = win.Left
        WindowState = win.WindowState
    End Sub

    ''' <summary>
    ''' Pulls the window back when its centre lies past the right or bottom edge of the virtual
    ''' screen, by aligning its far edge with that screen edge. Example: screen height 1080, top
    ''' 1000 and window height 400 give a centre of 1200, which exceeds 1080, so top becomes 680.
    ''' </summary>
    Private Sub MoveIntoView()
        Dim ScreenHeight As Double = Windows.SystemParameters.VirtualScreenHeight
        Dim ScreenWidth As Double = Windows.SystemParameters.VirtualScreenWidth

        If WindowTop + WindowHeight / 2 > ScreenHeight Then
            WindowTop = ScreenHeight - WindowHeight
        End If
        If WindowLeft + WindowWidth / 2 > ScreenWidth Then
            WindowLeft = ScreenWidth - WindowWidth
        End If
        If WindowTop < 0 Then
            WindowTop = 0
        End If
        ' A negative left edge is kept when two or more monitors exist, since a screen can lie to
        ' the left of the primary one; with a single screen it is reset to 0.
        If WindowLeft < 0 And System.Windows.Forms.Screen.AllScreens.Count < 2 Then
            WindowLeft = 0
        End If
    End Sub

    ''' <summary>
    ''' Writes the held values in the order Load reads them, so MapFromView must capture the window
    ''' first.
    ''' </summary>
    Public Overrides Sub Save()
        Dim s As String = XmlConvert.ToString(WindowLeft)
        s = s & " " & XmlConvert.ToString(WindowTop)
        s = s & " " & XmlConvert.ToString(WindowWidth)
        s = s & " " & XmlConvert.ToString(WindowHeight)
        s = s & " " & XmlConvert.ToString(CInt(WindowState))
        Settings.WriteSetting(ViewName, ControlName, s)
    End Sub

    ''' <summary>
    ''' Caps width and height at the virtual screen's size and leaves smaller values as they are.
    ''' </summary>
    Private Sub SizeToFit()
        Dim ScreenHeight As Double = Windows.SystemParameters.VirtualScreenHeight
        Dim ScreenWidth As Double = Windows.SystemParameters.VirtualScreenWidth

        If WindowHeight > ScreenHeight Then
            WindowHeight = ScreenHeight
        End If
        If WindowWidth > ScreenWidth Then
            WindowWidth = ScreenWidth
        End If
    End Sub
End Class
End Namespace
