' Declares the control's base class and backing field, and wires up drag-and-drop notifications
' when constructed.
Imports System.Windows.Controls
Imports Telerik.Windows.Controls

Partial Public Class WochenplanungProjekt
    Inherits UserControl

#Region "Felder"

    Private _VisibilityChangedToWeekView As Boolean

#End Region

#Region "Methods /Functions"

    Public Sub New()
        InitializeComponent()
        RegisterDragDropEvents()
    End Sub

#End Region

End Class
