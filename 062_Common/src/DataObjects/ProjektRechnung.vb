' Carries Datum, Nettobetrag and the number and type strings as plain auto-implemented properties;
' none of them call sendPropertyChanged, so PropertyChanged fires only when that method is invoked
' directly.
Imports System.ComponentModel

Namespace DataObjects
Public Class ProjektRechnung
    Implements INotifyPropertyChanged

#Region "Notify"
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Friend Overridable Sub sendPropertyChanged(ByVal sProp As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(sProp))
    End Sub
#End Region

#Region "Properties"
    Public Property Datum As Date
    Public Property Nettobetrag As Double
    Public Property RechnungsArt As String
    Public Property RechnungsNr As String
    Public Property RepPrjNr As String
#End Region

End Class
End Namespace
