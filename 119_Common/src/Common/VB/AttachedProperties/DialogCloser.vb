' Lets a WPF window's dialog result be set through an attached property, for example from a
' binding. Each change on a Window copies the new value to Window.DialogResult; other targets are
' ignored.
Imports System.Windows
Namespace Common.VB.AttachedProperties
Public NotInheritable Class DialogCloser

    Public Shared ReadOnly DialogResultProperty As DependencyProperty = DependencyProperty.RegisterAttached("DialogResult", GetType(Nullable(Of Boolean)), GetType(DialogCloser), New PropertyMetadata(AddressOf DialogResultChanged))
    Private Shared Sub DialogResultChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim window As Window = TryCast(d, Window)
        If window IsNot Nothing Then
            window.DialogResult = CType(e.NewValue, Boolean?)
        End If
    End Sub
    Public Shared Sub SetDialogResult(ByVal target As Window, ByVal value As Boolean?)
        target.SetValue(DialogResultProperty, value)
    End Sub
End Class
End Namespace
