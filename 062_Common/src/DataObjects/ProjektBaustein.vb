' Plain data object with auto-implemented properties only; it carries no logic or change
' notification.
Namespace DataObjects
Public Class ProjektBaustein

#Region "Properties"
    Public Property AnzahlMitarbeiter As Integer
    Public Property Bezeichnung As String
    Public Property Checked As Boolean
    Public Property Dauer As Integer
    Public Property lfdNr As Integer
    Public Property Name As String
#End Region

End Class
End Namespace
