' Returns the single Style assigned to the Style property for every appointment, whatever the
' item, container or active view.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView

Public Class AppointmentStyleSelector

	Inherits OrientedAppointmentItemStyleSelector

	Property Style As Style

	Public Overrides Function SelectStyle(item As Object, container As DependencyObject, activeViewDefinition As ViewDefinitionBase) As Style

		Return Style

	End Function

End Class
