' Persists whether a Telerik RadExpander inside a view is expanded, as one Boolean setting keyed
' by ViewName and ControlName. MapFromView and MapToView copy the flag between the expander and
' IsExpanded, while Load and Save move it to and from the settings store.
Namespace Classes.ViewStateManager

  Public Class RadExpanderViewState
    Inherits ViewStateBase

    Public Sub New()
      MyBase.New()
      IsExpanded = False
    End Sub

    Public Sub New(ByVal pstrViewName As String, ByVal pstrExpanderName As String, ByVal pSettings As Common.Interfaces.ISettings)
      MyBase.New(pstrViewName, pstrExpanderName, pSettings)
      IsExpanded = False
    End Sub

    Private Property IsExpanded As Boolean

    Public Overrides Sub Load()
      Dim Value = Settings.ReadSetting(ViewName, ControlName, GetType(Boolean))

      ' A Nothing result leaves IsExpanded as it was, for example the value just read by
      ' MapFromView, or False after construction.
      If Not IsNothing(Value) Then
        Me.IsExpanded = CBool(Value)
      End If
    End Sub

    Public Overrides Sub MapFromView(ByVal pSourceView As System.Windows.FrameworkElement)
      ' SourceView ist eine UserControl. Aus dieser wird unten der Expander gefunden.
      Dim SourceExpander As Telerik.Windows.Controls.RadExpander

      ' FindControl resolves the dot-separated ControlName path from the view, and the result is
      ' cast to RadExpander.
      SourceExpander = CType(FindControl(pSourceView), Telerik.Windows.Controls.RadExpander)

      Me.IsExpanded = SourceExpander.IsExpanded
    End Sub

    Public Overrides Sub MapToView(ByVal pDestView As System.Windows.FrameworkElement)
      ' DestView ist eine UserControl in dem der Expander gesucht und gefunden wird.
      Dim DestExpander As Telerik.Windows.Controls.RadExpander

      DestExpander = CType(FindControl(pDestView), Telerik.Windows.Controls.RadExpander)

      DestExpander.IsExpanded = Me.IsExpanded
    End Sub

    Public Overrides Sub Save()
      Settings.WriteSetting(ViewName, ControlName, Me.IsExpanded)
    End Sub

  End Class
End Namespace
