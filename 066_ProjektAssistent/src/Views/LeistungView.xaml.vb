' Defines a view class deriving from ViewBase that adds no members of its own, relying on what it
' inherits.
Imports System.Windows.Controls.Primitives

Namespace Views

	Public Class LeistungView
		Inherits ViewBase

#Region "Methods"

#Region "Methods: Standard"

#End Region

#Region "Methods: Zusätzlich"

#End Region

#End Region

#Region "Event Handlers"

#End Region

#Region "Event Handlers: RadControls"

#End Region

	End Class

End Namespace
