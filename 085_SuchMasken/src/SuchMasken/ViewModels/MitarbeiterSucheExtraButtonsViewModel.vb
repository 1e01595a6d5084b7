' Holds state for the extra buttons of the employee search: a command property that outside code
' assigns, and a clipboard-permission flag that bindings observe through the inherited change
' notification.
Imports Common.VB.Classes

Namespace SuchMasken.ViewModels
Public Class MitarbeiterSucheExtraButtonsViewModel
    Inherits PropertyChangedBase

    Public Sub New()

    End Sub


    Public Property ZwischenablageCommand() As Telerik.Windows.Controls.DelegateCommand


    Public Const ZwischenablageErlaubtPropertyName As String = "ZwischenablageErlaubt"
    Private _ZwischenablageErlaubt As Boolean

    Public Property ZwischenablageErlaubt() As Boolean
        Get
            Return _ZwischenablageErlaubt
        End Get
        Set(value As Boolean)
            ' Notification fires only on a real change, so assigning the same value again raises
            ' nothing.
            If Not value = _ZwischenablageErlaubt Then
                _ZwischenablageErlaubt = value
                OnPropertyChanged(ZwischenablageErlaubtPropertyName)
            End If
        End Set
    End Property

End Class
End Namespace
