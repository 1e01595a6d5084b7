' Holds one employee record: identity, active flag, picture path, entry, exit and birth dates, and
' vacation figures. The three dates are nullable, so Nothing marks an unset date.
Namespace CommonPlanBZP.DataObjects
Public Class DataObjectMitarbeiterVelvelor

    Public Property Aktiv As Boolean
    Public Property BildPfad As String
    Public Property DatumAustritt As Date?
    Public Property DatumEintritt As Date?
    Public Property Geburtstag As Date?
    Public Property Name1 As String
    Public Property Nummer As String
    Public Property RecordNr As Long
    Public Property Status As Integer
    Public Property UrlaubGesamt As Double
    Public Property UrlaubGenommen As Double
    Public Property UrlaubRestVorjahr As Double

End Class
End Namespace
