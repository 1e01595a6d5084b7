Imports System.ComponentModel

Namespace Classes
    ''' <summary>
    ''' Eine Basisklasse, die die OnPropertyChanged-Events für an WPF gebundene Properties zur Verfügung stellt.
    ''' OnPropertyChanged soll innerhalb der Setter aufgerufen werden.
    ''' </summary>
    Public Class PropertyChangedBase : Implements INotifyPropertyChanged
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Nur persistent, kein Binding möglich.
        ''' </summary>
        Public PropertyChangedEnabled As Boolean = True

        Public Property PropertyNameVerificationEnabled As Boolean = True

        ''' <summary>
        ''' Löst das PropertyChanged-Event für die angegebene Property aus.
        ''' </summary>
        ''' <param name="pstrPropertyName"></param>
        Protected Sub OnPropertyChanged(ByVal pstrPropertyName As String)
            ' Verification runs before raising, so a misspelled name is checked even when events
            ' are switched off.
            If PropertyNameVerificationEnabled Then
                VerifyPropertyName(pstrPropertyName)
            End If

            ' PropertyChangedEnabled is a field, so WPF cannot bind to it; while it is False,
            ' changes raise no event and bound views keep showing old values.
            If PropertyChangedEnabled Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
            End If
        End Sub


        ''' <summary>
        ''' Conditional: calls are compiled away in builds without DEBUG, so release builds never
        ''' verify names.
        ''' </summary>
        <Conditional("DEBUG")>
        <DebuggerStepThrough>
        Private Sub VerifyPropertyName(ByVal pstrPropertyName As String)
            ' An empty or Nothing name, which signals that all properties changed, is always
            ' accepted.
            If Not String.IsNullOrEmpty(pstrPropertyName) And IsNothing(TypeDescriptor.GetProperties(Me)(pstrPropertyName)) Then

                Dim _TypeName As String = Me.GetType().Name
                Dim _Msg As String = "OnPropertyChanged(""" & pstrPropertyName & """) wurde in der Klasse """ & _TypeName & """ aufgerufen,"
                _Msg = _Msg & " aber die Property """ & pstrPropertyName & """ existiert nicht in der Klasse """ & _TypeName & """."

            End If
        End Sub

    End Class

End Namespace
