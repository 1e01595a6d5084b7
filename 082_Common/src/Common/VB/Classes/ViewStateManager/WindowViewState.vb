Imports System.Windows
Imports System.Windows.Forms
Imports Common.VB.Interfaces
Imports System.Xml


Namespace Common.VB.Classes.ViewStateManager

    ''' <summary>   Håndterer view state for windows </summary>
    Public Class WindowViewState
        Inherits ViewStateBase

#Region "Properties"

        ''' <summary>   Höhe des Fensters    </summary>
        Private Property WindowHeight() As Double

        ''' <summary>   Abstand zum linken Fensterrand   </summary>
        Private Property WindowLeft() As Double

        ''' <summary>   Status des Fensters (Minimiert, Normal)  </summary>
        Private Property WindowState() As System.Windows.WindowState

        ''' <summary>   Abstand zum oberen Fensterrand   </summary>
        Private Property WindowTop() As Double

        ''' <summary>   Breite des Fensters      </summary>
        Private Property WindowWidth() As Double
#End Region

#Region "Ctor"

        ''' <summary>   Erzeugt ein neues Objekt   </summary>
        Public Sub New()
            MyBase.New()

            ' Zero size and position stay in effect until MapFromView or Load replaces them.
            WindowHeight = 0
            WindowLeft = 0
            WindowState = System.Windows.WindowState.Normal
            WindowTop = 0
            WindowWidth = 0

            ' "Window" is the second settings key; this constructor leaves ViewName at Nothing, so
            ' it must be set before Load or Save.
            ControlName = "Window"
        End Sub

        ''' <summary>   Erzeugt ein neues initialisiertes Objekt           </summary>
        ''' <param name="pstrViewName">   Klartextname der View,          
        ''' der das Control gehört                                       </param>
        ''' <param name="pSettings">      Zugriff auf die Einstellungen
        ''' einer Anwendung              </param>
        Public Sub New(ByVal pstrViewName As String, ByVal pSettings As ISettings)
            MyBase.New(pstrViewName, "Window", pSettings)

            WindowHeight = 0
            WindowLeft = 0
            WindowState = System.Windows.WindowState.Normal
            WindowTop = 0
            WindowWidth = 0
        End Sub
#End Region


#Region "Public Methods"
        ''' <summary>   Holt die gespeicherte View-Position aus dem Speicher und setzt die Eigenschaften entsprechend      </summary>
        Public Overrides Sub Load()
            Dim objSetting As Object = Nothing

            ' load the settings, which are stored as string
            objSetting = Settings.ReadSetting(ViewName, ControlName, GetType(String))

            ' When nothing or an empty string is stored, the values taken earlier by MapFromView
            ' are kept, but still adjusted to the screen below.
            If Not IsNothing(objSetting) Then

                ' Split the string at space and convert the values
                Dim strValues As String = CStr(objSetting)

                If Not String.IsNullOrEmpty(strValues) Then
                    ' Split without arguments splits on whitespace. The string must hold at least
                    ' five values in the order written by Save: Left Top Width Height State.
                    Dim str() As String = strValues.Split
                    ' Convert.ToDouble uses current culture, but XmlConvert.ToDouble uses a neutral culture
                    WindowLeft = XmlConvert.ToDouble(str(0))
                    WindowTop = XmlConvert.ToDouble(str(1))
                    WindowWidth = XmlConvert.ToDouble(str(2))
                    WindowHeight = XmlConvert.ToDouble(str(3))
                    ' The state is stored as its enum integer, e.g. 2 for Maximized.
                    WindowState = CType(XmlConvert.ToInt32(str(4)), System.Windows.WindowState)
                End If
            End If

            ' Make sure the window fits nicely on the screen
            SizeToFit()
            ' SizeToFit runs first so that height and width are no larger than the screen, and the
            ' bottom and right adjustments in MoveIntoView cannot push Top or Left below zero on
            ' their own.
            MoveIntoView()
        End Sub

        ''' <summary>   Lade die Werte der Eigenschaften (Values) aus den Steuerelementen in die ViewState-Klasse          </summary>
        ''' <param name="pSourceView">  Die Source View in die der ViewState gemappt wird      </param>
        Public Overrides Sub MapFromView(pSourceView As FrameworkElement)
            ' pSourceView must be a Window; any other FrameworkElement makes DirectCast throw
            ' InvalidCastException.
            Dim objSourceView As Window = DirectCast(pSourceView, Window)

            WindowHeight = objSourceView.Height
            WindowWidth = objSourceView.Width
            WindowTop = objSourceView.Top
            WindowLeft = objSourceView.Left
            WindowState = objSourceView.WindowState
        End Sub

        ''' <summary>   Lade die Werte der Steuerelemente aus der ViewState-Klasse, 
        ''' in der die Eigenschaften (Values) des Controls gespeichert sind, in das Control  </summary>
        ''' <param name="pDestView">    Die Destination View in die der ViewState gemappt wird      </param>
        Public Overrides Sub MapToView(pDestView As FrameworkElement)
            Dim objView As Window = DirectCast(pDestView, Window)

            objView.Left = WindowLeft
            objView.Top = WindowTop
            objView.Width = WindowWidth
            objView.Height = WindowHeight
            objView.WindowState = WindowState

            ' This *must* be done twice to deal with some weird race conditions
            ' when transitioning from a maximized state on one monitor through
            ' a restore and on to a normal state in a monitor with different dpi settings
            If objView.WindowState <> WindowState Then objView.WindowState = WindowState

        End Sub


        ''' <summary>   Speichert die View-Position in der Serialisierten View             </summary>
        Public Overrides Sub Save()

            ' Example result: "100 50 800 600 2" for a maximized 800x600 window at 100,50. The
            ' order must stay in step with the indexes read in Load.
            Dim strSettingValue As String = String.Empty

            ' Convert.ToString(double) uses culture-specific formatting, XmlConvert uses culture invariant formatting
            strSettingValue &= XmlConvert.ToString(WindowLeft)
            strSettingValue &= " " & XmlConvert.ToString(WindowTop)
            strSettingValue &= " " & XmlConvert.ToString(WindowWidth)
            strSettingValue &= " " & XmlConvert.ToString(WindowHeight)
            strSettingValue &= " " & XmlConvert.ToString(CInt(WindowState))

            Settings.WriteSetting(ViewName, ControlName, strSettingValue)
        End Sub
#End Region

#Region "Private Methods"

        ''' <summary>   Size to fit the current screen  </summary>
        Private Sub SizeToFit()
            ' better to use the values of SystemParameters.Workarea,
            ' but they are wrong in multiple monitor situations
            Dim intScreenHeight As Double = SystemParameters.VirtualScreenHeight
            Dim intScreenWidth = SystemParameters.VirtualScreenWidth

            ' Only shrinks. With two 1920x1080 monitors side by side the virtual width is 3840, so
            ' a 3000-wide window is left as it is.
            If WindowHeight > intScreenHeight Then
                WindowHeight = intScreenHeight
            End If

            If WindowWidth > intScreenWidth Then
                WindowWidth = intScreenWidth
            End If
        End Sub


        ''' <summary>   Make sure the window is fully visiable </summary>
        ''' <remarks>
        ''' The code here is paralleling the WPF placement code in WINDOW.CS,
        ''' but is using the aggregate monitor space rather than just the 
        ''' monitor that contains the window
        ''' </remarks>
        Private Sub MoveIntoView()

            ' better to use the values of SystemParameters.Workarea,
            ' but they are wrong in multiple monitor situations
            Dim dblScreenHeight As Double = SystemParameters.VirtualScreenHeight
            Dim dblScreenWidth = SystemParameters.VirtualScreenWidth

            ' Ensure the Window's title bar is on the screen.
            ' If the Window is hanging off the bottom of the screen
            '  then move it up

            ' Try to ensure that half the Window is visible
            If WindowTop + WindowHeight / 2 > dblScreenHeight Then
                ' Example: screen height 1080, top 900, height 400: 900 + 200 = 1100 exceeds 1080,
                ' so top becomes 680 and the whole window fits.
                WindowTop = dblScreenHeight - WindowHeight
            End If

            ' Try to ensure that half the Window is visible
            If WindowLeft + WindowWidth / 2 > dblScreenWidth Then
                WindowLeft = dblScreenWidth - WindowWidth
            End If

            ' This ensures that the title bar does not move off the top of the screen
            ' Unfortunately it does not ensure that sufficient of the Window is visible
            ' in the horizontal axis
            If WindowTop < 0 Then
                ' Runs after the bottom adjustment so that, if both apply, the title bar stays on
                ' screen.
                WindowTop = 0
            End If

            ' If the only screen has changed then move it to be visible
            ' on the once screen which is all the user can see
            If WindowLeft < 0 And Screen.AllScreens.Count < 2 Then
                ' With two or more screens a negative Left is kept, because a monitor placed left
                ' of the primary one has negative coordinates.
                WindowLeft = 0
            End If

        End Sub
#End Region
    End Class
End Namespace
