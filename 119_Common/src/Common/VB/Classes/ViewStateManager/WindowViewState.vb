' Keeps a window's position, size and state, stores them as one space-separated string under the
' view and control name, and applies them back to a Window. After loading, the values are fitted
' to the virtual screen so the window stays reachable.
Imports System.Windows
Imports System.Windows.Forms
Imports System.Xml
Namespace Common.VB.Classes.ViewStateManager
    Public Class WindowViewState
        Inherits ViewStateBase
        Private Property WindowHeight() As Double

        Private Property WindowLeft() As Double

        Private Property WindowState() As System.Windows.WindowState

        Private Property WindowTop() As Double

        Private Property WindowWidth() As Double

        ''' <summary>
        ''' Both constructors start from zero position and size with Normal state and use "Window"
        ''' as the control name.
        ''' </summary>
        Public Sub New()

            Me.WindowHeight = 0
            Me.WindowLeft = 0
            Me.WindowState = System.Windows.WindowState.Normal
            Me.WindowTop = 0
            Me.WindowWidth = 0
            Me.ControlName = "Window"
        End Sub

        Public Sub New(pstrViewName As String, pSettings As Interfaces.ISettings)
            MyBase.New(pstrViewName, "Window", pSettings)
            Me.WindowHeight = 0
            Me.WindowLeft = 0
            Me.WindowState = System.Windows.WindowState.Normal
            Me.WindowTop = 0
            Me.WindowWidth = 0
        End Sub

        Public Overrides Sub Load()
            Dim _value As Object = Nothing

            ' Nothing or an empty string leaves the values from the last MapFromView untouched,
            ' but they are still clamped below.
            _value = Me.Settings.ReadSetting(ViewName, ControlName, GetType(String))

            If Not (IsNothing(_value)) Then
                Dim _str As String = CType(_value, String)
                If Not (String.IsNullOrEmpty(_str)) Then
                    ' An empty separator array splits on whitespace, matching the single spaces
                    ' Save writes; the tokens are read in Save's order: left, top, width, height,
                    ' then state as an integer.
                    Dim _parts() As String = _str.Split(New Char() {})
                    Me.WindowLeft = XmlConvert.ToDouble(_parts(0))
                    Me.WindowTop = XmlConvert.ToDouble(_parts(1))
                    Me.WindowWidth = XmlConvert.ToDouble(_parts(2))
                    Me.WindowHeight = XmlConvert.ToDouble(_parts(3))
                    Me.WindowState = CType(XmlConvert.ToInt32(_parts(4)), System.Windows.WindowState)
                End If
            End If

            ' Size is clamped before position because MoveIntoView uses the clamped size: width
            ' 3000 on a 1920 wide virtual screen becomes 1920, and a left of 1500 then gives 1500
            ' + 960 > 1920, so left becomes 0; unclamped it would become -1080.
            Me.SizeToFit()
            Me.MoveIntoView()
        End Sub
        Public Overrides Sub MapFromView(pSourceView As FrameworkElement)
            Dim _view = CType(pSourceView, Window)
            Me.WindowHeight = _view.Height
            Me.WindowWidth = _view.Width
            Me.WindowTop = _view.Top
            Me.WindowLeft = _view.Left
            Me.WindowState = _view.WindowState
        End Sub

        Public Overrides Sub MapToView(pDestView As FrameworkElement)
            Dim _view = CType(pDestView, Window)
            _view.Left = Me.WindowLeft
            _view.Top = Me.WindowTop
            _view.Width = Me.WindowWidth
            _view.Height = Me.WindowHeight
            _view.WindowState = Me.WindowState
            If (_view.WindowState <> Me.WindowState) Then
                _view.WindowState = Me.WindowState
            End If
        End Sub

        Private Sub MoveIntoView()
            Dim _virtScreenHeight = SystemParameters.VirtualScreenHeight
            Dim _virtScreenWidth = SystemParameters.VirtualScreenWidth

            ' A window whose vertical midpoint lies below the virtual screen is pulled up until
            ' its bottom edge meets it: with height 1080, top 900 and window height 400, 900 + 200
            ' > 1080, so top becomes 680.
            If (WindowTop + WindowHeight / 2 > _virtScreenHeight) Then
                WindowTop = _virtScreenHeight - WindowHeight
            End If

            If (WindowLeft + WindowWidth / 2 > _virtScreenWidth) Then
                WindowLeft = _virtScreenWidth - WindowWidth
            End If

            If (WindowTop < 0.0) Then WindowTop = 0.0

            ' A negative left is reset to 0 only with fewer than two screens; with several screens
            ' it is kept.
            If (WindowLeft < 0.0 And Screen.AllScreens.Count < 2) Then WindowLeft = 0.0

        End Sub
        Public Overrides Sub Save()
            Dim _str As String
            ' XmlConvert writes culture-invariant numbers, so Load's XmlConvert parsing reads them
            ' back under any current culture.
            _str = XmlConvert.ToString(Me.WindowLeft)
            _str &= " " & XmlConvert.ToString(Me.WindowTop)
            _str &= " " & XmlConvert.ToString(Me.WindowWidth)
            _str &= " " & XmlConvert.ToString(Me.WindowHeight)
            _str &= " " & XmlConvert.ToString(CInt(Me.WindowState))
            Me.Settings.WriteSetting(ViewName, ControlName, _str)
        End Sub

        Private Sub SizeToFit()
            Dim _VirtualScreenHeight = SystemParameters.VirtualScreenHeight
            Dim _VirtualScreenWidth = SystemParameters.VirtualScreenWidth

            If (WindowHeight > _VirtualScreenHeight) Then WindowHeight = _VirtualScreenHeight
            If (WindowWidth > _VirtualScreenWidth) Then WindowWidth = _VirtualScreenWidth
        End Sub
    End Class
End Namespace
