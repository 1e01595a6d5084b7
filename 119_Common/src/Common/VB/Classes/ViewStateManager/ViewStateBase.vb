Imports System.ComponentModel
Imports System.Windows
Namespace Common.VB.Classes.ViewStateManager
    ''' <summary>
    ''' Base for one saved piece of view state, identified by ViewName and ControlName. The
    ''' dependency properties let these values be set or bound in XAML; subclasses define how state
    ''' is read, written and applied.
    ''' </summary>
    Public MustInherit Class ViewStateBase
        Inherits DependencyObject


        '==================================
        'ControlName
        '==================================
        Public Shared ReadOnly ControlNameProperty As DependencyProperty = _
          DependencyProperty.Register("ControlName", GetType(String), GetType(ViewStateBase), New PropertyMetadata(Nothing))

        Public Property ControlName() As String
            Get
                Return CStr(GetValue(ControlNameProperty))
            End Get
            Set(value As String)
                SetValue(ControlNameProperty, value)
            End Set
        End Property
        '==================================
        'ViewName
        '==================================

        Public Shared ReadOnly ViewNameProperty As DependencyProperty = _
          DependencyProperty.Register("ViewName", GetType(String), GetType(ViewStateBase), New PropertyMetadata(Nothing))

        Public Property ViewName() As String
            Get
                Return CStr(GetValue(ViewNameProperty))
            End Get
            Set(value As String)
                SetValue(ViewNameProperty, value)
            End Set
        End Property
        '==================================
        'Settings
        ' die Einstellungen, wo 
        ' die Konfigurationen und 
        ' die Ansichtszustände gespeichert werden, und 
        ' wie sie ausgelesen werden
        '==================================

        Public Shared ReadOnly SettingsProperty As DependencyProperty = _
          DependencyProperty.Register("Settings", GetType(Interfaces.ISettings), GetType(ViewStateBase), New PropertyMetadata(Nothing))

        Public Property Settings() As Interfaces.ISettings
            Get
                Return DirectCast(Me.GetValue(SettingsProperty), Interfaces.ISettings)
            End Get
            Set(value As Interfaces.ISettings)
                Me.SetValue(SettingsProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Leaves ViewName, ControlName and Settings as Nothing so an instance can be declared in
        ''' XAML and filled in afterwards.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Only ViewName is checked; ControlName and Settings may be Nothing here.
        ''' </summary>
        Public Sub New(pstrViewName As String, pstrControlName As String, pSettings As Interfaces.ISettings)
            If String.IsNullOrEmpty(pstrViewName) Then
                Throw New ArgumentException(
                    "ViewStateBase.New" & vbNewLine &
                    "Der Parameter pstrViewName darf nicht leer sein.",
                    "pstrViewName")
            End If
            Me.ViewName = pstrViewName
            Me.ControlName = pstrControlName
            Me.Settings = pSettings
        End Sub

        ''' <summary>
        ''' Sucht nach ControName relativ zu pParent.
        ''' Der ControlName wird diesbezüglich an '.' gesplittet.
        ''' </summary>
        ''' <param name="pParentView"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Angenommen ControlName = "TermineGridView" und pParentView="Window",
        ''' dann wird zurückgegeben: Window.TermineGridView.
        ''' 
        ''' Angenommen ControlName = "TermineTabControl.TermineGridView" und pParentView="Window",
        ''' dann wird zurückgegeben: Window.TermineTabControl.TermineGridView
        ''' </remarks>
        Protected Function FindControl(pParentView As FrameworkElement) As FrameworkElement
            ' Each dotted segment is looked up in the name scope of the element found before it.
            ' If any segment is not found, Nothing is returned. ControlName must not be Nothing.
            Dim _rCtlNames() As String = Me.ControlName.Split(New Char() {"."c})
            Dim _rParent As FrameworkElement = pParentView
            For Each strControlName In _rCtlNames
                _rParent = DirectCast(_rParent.FindName(strControlName), FrameworkElement)
                If _rParent Is Nothing Then Exit For
            Next
            Return _rParent
        End Function

        ''' <summary>
        ''' ViewStateManager calls MapFromView before both Load and Save, so implementations can
        ''' rely on values already taken from the view.
        ''' </summary>
        Public MustOverride Sub Load()
        Public MustOverride Sub Save()
        Public MustOverride Sub MapFromView(pSourceView As FrameworkElement)
        Public MustOverride Sub MapToView(pDestView As FrameworkElement)
    End Class
End Namespace
