' Base class for objects that remember one part of a view's state in an ISettings store, under a
' view name and a control name. Subclasses implement the four abstract steps, which
' ViewStateManager runs in a fixed order, and FindControl resolves the target element for
' subclasses that work on a named child. The properties are dependency properties, so they can
' also be set after the parameterless constructor.
Imports System.Windows

Namespace Common.Classes.ViewStateManager
Public MustInherit Class ViewStateBase
    Inherits DependencyObject

#Region "DependencyProperty ControlName"
    Public Property ControlName() As String
        Get
            Return CStr(GetValue(ControlNameProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ControlNameProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Serves both as the key for the stored setting and as the dot-separated path of element names
    ''' that FindControl follows.
    ''' </summary>
    Public Shared ReadOnly ControlNameProperty As DependencyProperty _
     = DependencyProperty.Register("ControlName",GetType(String),GetType(ViewStateBase),New PropertyMetadata(Nothing))

#End Region

#Region "DependencyProperty ViewName"
    Public Property ViewName() As String
        Get
            Return CStr(GetValue(ViewNameProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ViewNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ViewNameProperty As DependencyProperty _
     = DependencyProperty.Register("ViewName",GetType(String),GetType(ViewStateBase),New _
                                   PropertyMetadata(Nothing))

#End Region

#Region "DependencyProperty Settings"
    Public Property Settings() As Interfaces.ISettings
        Get
            Return CType(GetValue(SettingsProperty), Interfaces.ISettings)
        End Get
        Set(ByVal value As Interfaces.ISettings)
            SetValue(SettingsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SettingsProperty As DependencyProperty _
             = DependencyProperty.Register("Settings",GetType(Interfaces.ISettings),GetType(ViewStateBase),New _
                                           PropertyMetadata(Nothing))

#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only the view name is checked, and an empty one throws ArgumentException; the control name
    ''' and settings are stored as given.
    ''' </summary>
    Public Sub New(ByVal pstrViewName As String, ByVal pstrControlName As String, ByVal pSettings As Interfaces.ISettings)
        If (String.IsNullOrEmpty(pstrViewName)) Then
            Throw New System.ArgumentException("ViewStateBase.New" + ControlChars.CrLf + _
                "Der Parameter pstrViewName darf nicht leer sein.", "pstrViewName")
        Else
            ViewName = pstrViewName
        End If

        ControlName = pstrControlName
        Settings = pSettings
    End Sub

    ''' <summary>
    ''' Follows ControlName token by token, calling FindName on the element found for the previous
    ''' token and starting at pParentView; for example, "a.b" finds a from the parent, then b from
    ''' a. It returns Nothing as soon as a token is not found.
    ''' </summary>
    Protected Function FindControl(ByVal pParentView As FrameworkElement) As FrameworkElement
        Dim ControlNameTokens As String() = ControlName.Split("."c)
        Dim sourceControl As FrameworkElement = pParentView

        For Each ControlToken As String In ControlNameTokens
            sourceControl = CType(sourceControl.FindName(ControlToken), FrameworkElement)
            If sourceControl Is Nothing Then Exit For
        Next

        Return sourceControl
    End Function

    ''' <summary>
    ''' Loads stored values into the object, replacing those captured by MapFromView wherever a
    ''' setting exists.
    ''' </summary>
    Public MustOverride Sub Load()

    Public MustOverride Sub MapFromView(ByVal pSourceView As FrameworkElement)
    Public MustOverride Sub MapToView(ByVal pDestView As FrameworkElement)

    Public MustOverride Sub Save()

End Class
End Namespace
