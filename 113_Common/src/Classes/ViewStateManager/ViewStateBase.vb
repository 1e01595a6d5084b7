Imports System.Windows

Namespace Classes.ViewStateManager

  ''' <summary>
  ''' Links one control, named by ControlName, in one view, named by ViewName, to one settings entry
  ''' under that key pair. Subclasses implement the four steps driven by ViewStateManager. Deriving
  ''' from DependencyObject lets these properties be data-bound.
  ''' </summary>
  Public MustInherit Class ViewStateBase
    Inherits System.Windows.DependencyObject

    ''' <summary>
    ''' ViewName, ControlName and Settings remain Nothing here. They must be set before Load, Save
    ''' or FindControl use them.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only ViewName is validated. ControlName and Settings are stored as given.
    ''' </summary>
    Public Sub New(ByVal pstrViewName As String, ByVal pstrControlName As String, ByVal pSettings As Common.Interfaces.ISettings)
      ' Check if pstrViewName is null or empty
      If String.IsNullOrEmpty(pstrViewName) Then
        Throw New ArgumentException("ViewStateBase.New" & vbCrLf & "Der Parameter pstrViewName darf nicht leer sein.", NameOf(pstrViewName))
      End If

      ' Set Properties
      Me.ViewName = pstrViewName
      Me.ControlName = pstrControlName
      Me.Settings = pSettings
    End Sub

#Region "Dependency Properties"

    Public Shared ReadOnly ControlNameProperty As DependencyProperty =
        DependencyProperty.Register("ControlName",
                                    GetType(String),
                                    GetType(ViewStateBase),
                                    New PropertyMetadata(Nothing))

    Public Shared ReadOnly ViewNameProperty As DependencyProperty =
          DependencyProperty.Register("ViewName",
                                      GetType(String),
                                      GetType(ViewStateBase),
                                      New PropertyMetadata(Nothing))

    Public Shared ReadOnly SettingsProperty As DependencyProperty =
        DependencyProperty.Register("Settings",
                                    GetType(Common.Interfaces.ISettings),
                                    GetType(ViewStateBase),
                                    New PropertyMetadata(Nothing))

#End Region

#Region "Properties"

    Public Property ControlName() As String
      Get
        Return CStr(GetValue(ControlNameProperty))
      End Get
      Set(ByVal value As String)
        SetValue(ControlNameProperty, value)
      End Set
    End Property

    Public Property ViewName() As String
      Get
        Return CStr(GetValue(ViewNameProperty))
      End Get
      Set(ByVal value As String)
        SetValue(ViewNameProperty, value)
      End Set
    End Property

    Public Property Settings() As Common.Interfaces.ISettings
      Get
        Return CType(GetValue(SettingsProperty), Common.Interfaces.ISettings)
      End Get
      Set(ByVal value As Common.Interfaces.ISettings)
        SetValue(SettingsProperty, value)
      End Set
    End Property

#End Region


    ''' <summary>
    ''' ControlName is a dot-separated path. Each segment is looked up with FindName on the element
    ''' found by the previous segment, starting at the view, e.g. "DetailPanel.OrdersGrid".
    ''' </summary>
    Protected Function FindControl(ByVal pParentView As System.Windows.FrameworkElement) As System.Windows.FrameworkElement
      Dim TargetElement As System.Windows.FrameworkElement
      Dim ControlParts As String()

      ControlParts = Me.ControlName.Split("."c)
      TargetElement = pParentView
      For Each ControlPart In ControlParts
        ' A segment that is not found yields Nothing, which is returned to the caller. The cast
        ' requires each named object to be a FrameworkElement.
        TargetElement = CType(TargetElement.FindName(ControlPart), System.Windows.FrameworkElement)
        If TargetElement Is Nothing Then Exit For
      Next

      Return TargetElement
    End Function

    ''' <summary>
    ''' Lädt den Zustand.
    ''' </summary>
    Public MustOverride Sub Load()
    ''' <summary>
    ''' Liest die Werte der Steuerelemente aus und stellt sie in der vorgebenen Namensstrucktur zur Verfügung.
    ''' </summary>
    ''' <param name="pSourceView">Die Quelle dieser Werte, beispielsweise ein UserControl. Aus diesem soll unter andere das zu speichernde Control gesucht werden.</param>
    Public MustOverride Sub MapFromView(ByVal pSourceView As System.Windows.FrameworkElement)
    ''' <summary>
    ''' Stellt die vorhandenen Zustandswerte im gewünschten Steuerelemente dar.
    ''' </summary>
    ''' <param name="pDestView">Das Ziel für den Zustand, beispielsweise ein UserControl. Aus diesem soll unter andere das für die Darstellung zu verwendende Control gesucht werden.</param>
    Public MustOverride Sub MapToView(ByVal pDestView As System.Windows.FrameworkElement)
    ''' <summary>
    ''' Writes the current state values to Settings under ViewName and ControlName.
    ''' </summary>
    Public MustOverride Sub Save()

  End Class
End Namespace
