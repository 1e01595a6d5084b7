' Persists a window's position, size and WindowState as one space-separated setting under
' ViewName, with the fixed control name "Window". MapFromView and MapToView cast the view itself
' to a Window instead of using FindControl, and copy the five values. Save writes them with
' XmlConvert. Load parses them and then shrinks and moves the result so it fits the virtual
' screen.
Namespace Classes.ViewStateManager

  Public Class WindowViewState
    Inherits ViewStateBase

    Public Sub New()
      MyBase.New()
      WindowTop = 0
      WindowLeft = 0
      WindowWidth = 0
      WindowHeight = 0
      WindowState = Windows.WindowState.Normal
    End Sub

    Public Sub New(ByVal pstrViewName As String, ByVal pSettings As Common.Interfaces.ISettings)
      ' ControlName is fixed to "Window" and serves only as part of the settings key.
      MyBase.New(pstrViewName, "Window", pSettings)
      WindowTop = 0
      WindowLeft = 0
      WindowWidth = 0
      WindowHeight = 0
      WindowState = Windows.WindowState.Normal
    End Sub

    Private Property WindowTop As Double
    Private Property WindowLeft As Double
    Private Property WindowWidth As Double
    Private Property WindowHeight As Double
    Private Property WindowState As Windows.WindowState

    Public Overrides Sub Load()
      Dim LongValue As String = Nothing

      LongValue = CStr(Settings.ReadSetting(ViewName, ControlName, GetType(String)))

      If Not IsNothing(LongValue) Then
        ' An empty string is skipped like Nothing and keeps the captured values. Otherwise at
        ' least five tokens are read, in the order Left, Top, Width, Height, State.
        If Not String.IsNullOrEmpty(LongValue) Then
          Dim Values As String()

          Values = LongValue.Split()
          ' XmlConvert uses invariant formatting, so a value such as "120.5" reads back the same
          ' under any current culture.
          WindowLeft = Xml.XmlConvert.ToDouble(Values(0))
          WindowTop = Xml.XmlConvert.ToDouble(Values(1))
          WindowWidth = Xml.XmlConvert.ToDouble(Values(2))
          WindowHeight = Xml.XmlConvert.ToDouble(Values(3))
          WindowState = CType(Xml.XmlConvert.ToInt32(Values(4)), Windows.WindowState)
        End If
      End If

      ' Clamping runs even when nothing was read. Size comes first because MoveIntoView uses
      ' WindowHeight and WindowWidth to compute the corrected position.
      SizeToFit()
      MoveIntoView()
    End Sub

    Public Overrides Sub MapToView(ByVal pDestView As System.Windows.FrameworkElement)
      Dim DestWindow As Windows.Window

      DestWindow = DirectCast(pDestView, Windows.Window)
      DestWindow.Left = WindowLeft
      DestWindow.Top = WindowTop
      DestWindow.Width = WindowWidth
      DestWindow.Height = WindowHeight
      DestWindow.WindowState = WindowState
    End Sub

    Public Overrides Sub MapFromView(ByVal pSourceView As System.Windows.FrameworkElement)
      Dim SourceWindow As Windows.Window

      SourceWindow = DirectCast(pSourceView, Windows.Window)
      WindowHeight = SourceWindow.Height
      WindowWidth = SourceWindow.Width
      WindowTop = SourceWindow.Top
      WindowLeft = SourceWindow.Left
      ' A minimized window is captured as Normal, so a later restore does not reopen it minimized.
      If SourceWindow.WindowState = Windows.WindowState.Minimized Then
        WindowState = Windows.WindowState.Normal
      Else
        WindowState = SourceWindow.WindowState
      End If
    End Sub

    Private Sub MoveIntoView()
      Dim VirtualHeight = Windows.SystemParameters.VirtualScreenHeight
      Dim VirtualWidth = Windows.SystemParameters.VirtualScreenWidth
      Dim VirtualTop = Windows.SystemParameters.VirtualScreenTop
      Dim VirtualLeft = Windows.SystemParameters.VirtualScreenLeft

      ' The window is pulled back when its vertical center lies below the bottom edge. With
      ' VirtualTop 0, VirtualHeight 1080, WindowTop 900 and WindowHeight 400, the center 1100
      ' exceeds 1080, so WindowTop becomes 680, aligning the bottom edges.
      If WindowTop + (WindowHeight / 2) > VirtualTop + VirtualHeight Then
        WindowTop = VirtualTop + VirtualHeight - WindowHeight
      End If
      ' The same rule applies horizontally, aligning the right edge when the horizontal center
      ' lies beyond the virtual screen.
      If WindowLeft + (WindowWidth / 2) > VirtualLeft + VirtualWidth Then
        WindowLeft = VirtualLeft + VirtualWidth - WindowWidth
      End If


      ' Applied last, so the top-left corner is never placed before the virtual screen's origin.
      If WindowTop < VirtualTop Then
        WindowTop = VirtualTop
      End If
      If WindowLeft < VirtualLeft Then
        WindowLeft = VirtualLeft
      End If
    End Sub

    Public Overrides Sub Save()
      Dim LongValue As String

      LongValue = Xml.XmlConvert.ToString(WindowLeft)
      LongValue &= " " & Xml.XmlConvert.ToString(WindowTop)
      LongValue &= " " & Xml.XmlConvert.ToString(WindowWidth)
      LongValue &= " " & Xml.XmlConvert.ToString(WindowHeight)
      ' WindowState is stored as its integer value, where Normal is 0, Minimized 1 and Maximized
      ' 2.
      LongValue &= " " & Xml.XmlConvert.ToString(CInt(WindowState))

      Settings.WriteSetting(ViewName, ControlName, LongValue)
    End Sub

    Private Sub SizeToFit()
      Dim VirtualHeight = Windows.SystemParameters.VirtualScreenHeight
      Dim VirtualWidth = Windows.SystemParameters.VirtualScreenWidth

      ' Sicherstellen, daß das Formular nicht höher als der VirtualScreen ist
      If WindowHeight > VirtualHeight Then
        WindowHeight = VirtualHeight
      End If

      ' Sicherstellen, daß das Formular nicht breiter als der VirtualScreen ist
      If WindowWidth > VirtualWidth Then
        WindowWidth = VirtualWidth
      End If

    End Sub

  End Class
End Namespace
