' Telerik ScheduleView style selector that returns the configured NonworkingHourStyle for every
' slot, ignoring the item, the container and the active view definition.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView

Namespace Classes
  Public Class SpecialSlotStyleSelectorAbwesenheit
    Inherits ScheduleViewStyleSelector

    Public Property NonworkingHourStyle() As Style
      Get
        Return Me.m_nonworkingHourStyle
      End Get
      Set(ByVal value As Style)
        Me.m_nonworkingHourStyle = value
      End Set
    End Property
    Private m_nonworkingHourStyle As Style

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject, ByVal activeViewDefinition As ViewDefinitionBase) As Style

      ' Returns Nothing until NonworkingHourStyle has been assigned.
      Return Me.NonworkingHourStyle

    End Function
  End Class

End Namespace
