' Pairs a DruckEinstellungen and a DruckListen as settable properties.
Imports Common.VB.Classes.Reporting

Namespace Classes
Public Class Druck

    Public Property DruckEinstellungen() As DruckEinstellungen
    Public Property DruckListen() As DruckListen

End Class   ' Druck
End Namespace
