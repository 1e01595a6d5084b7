' Base for objects that announce property changes through INotifyPropertyChanged. It has two
' switches: one stops the event from being raised, and the other turns off a debug-only check of
' the property name. Derived classes call OnPropertyChanged with the name of the property they
' changed.
Imports System.ComponentModel
Imports System.Diagnostics

Namespace Helpers
Friend Class PropertyChangedBase
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' When False, OnPropertyChanged still runs the name check but raises no event.
    ''' </summary>
    Property PropertyChangedEnabled As Boolean = True
    Property PropertyNameVerificationEnabled As Boolean = True

    Protected Sub OnPropertyChanged(pstrPropertyName As String)

        ' The check runs before the event switch is read, so a wrong name is still looked up while
        ' events are disabled.
        If PropertyNameVerificationEnabled Then
            VerifyPropertyName(pstrPropertyName)
        End If

        If PropertyChangedEnabled Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
        End If
    End Sub

    ''' <summary>
    ''' Conditional("DEBUG") makes the compiler drop calls to this method from builds without the
    ''' DEBUG symbol, so release builds skip the reflection lookup.
    ''' </summary>
    <Conditional("DEBUG")>
    <DebuggerStepThrough()>
    Private Sub VerifyPropertyName(pstrPropertyName As String)

        ' Verify that the given property actually exists on this object
        If Not String.IsNullOrEmpty(pstrPropertyName) And IsNothing(TypeDescriptor.GetProperties(Me)(pstrPropertyName)) Then
            Dim strTypeName As String = Me.GetType().Name
            Dim strMsg As String = "OnPropertyChanged(""" & pstrPropertyName & """) wurde in der Klasse """ & strTypeName & """ aufgerufen,"
            strMsg &= " aber die Property """ & pstrPropertyName & """ existiert nicht in der Klasse """ & strTypeName & """."
        End If
    End Sub
End Class
End Namespace
