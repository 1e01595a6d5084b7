' Holds one construction phase of a project: its schedule, staffing, predecessor reference and
' display values. Two shared comparison functions let a List(Of Bauphase) be sorted either by
' predecessor number or by start date.
Namespace CommonPlanBZP.DataObjects
Public Class Bauphase

    Public Property Aufwand As Integer
    Public Property Bauphase As Integer
    Public Property Beginn As Date
    Public Property Bemerkung As String
    Public Property Bezeichnung As String
    Public Property BZPGUID As String
    Public Property Checked As Boolean
    Public Property ColorIndex As Integer
    Public Property Dauer As Integer
    Public Property Ende As Date
    Public Property Fremdleistung As Boolean
    Public Property KO_Index As Integer
    Public Property MitarbeiterAnzahl As Integer
    Public Property MitarbeiterNachkalk As String
    Public Property PA_Index As Integer
    Public Property PrjAktiviert As Boolean
    Public Property PrjNr As String
    Public Property Reparatur As Boolean
    Public Property SamstagArbeit As Boolean
    Public Property Sonderfall As Integer
    Public Property ToolTip As String
    Public Property UnterbrechungGUID As String
    Public Property UpdateWinPlanerMitarbeiter As Boolean
    Public Property URL As String
    Public Property Verzug As Integer
    Public Property VorgängerBauphase As Integer
    Public Property VorgängerBauphaseBezeichnung As String
    Public Property Gerüst As Boolean
    Public Property GerüstStichtag As Date?
    ''' <summary>
    ''' Die Arbeitsstunden, welche pro Tag geplant werden. Dieser Wert kann auch geringer sein als 1 AS.
    ''' </summary>
    ''' <returns></returns>
    Public Property ArbeitsStd As Double

    ''' <summary>
    ''' Fits the Comparison(Of Bauphase) signature used by List.Sort and sorts ascending by
    ''' VorgängerBauphase, e.g. 3 before 5. List.Sort is not stable, so phases with equal values may
    ''' swap places.
    ''' </summary>
    Public Shared Function SortBauphasen(ByVal item1 As Bauphase, ByVal item2 As Bauphase) As Integer
        Return item1.VorgängerBauphase.CompareTo(item2.VorgängerBauphase)
    End Function

    ''' <summary>
    ''' Sorts ascending by Beginn. The Date comparison includes the time of day, so two phases on
    ''' the same day are ordered by their time.
    ''' </summary>
    Public Shared Function SortBauphasenByBeginn(ByVal item1 As Bauphase, ByVal item2 As Bauphase) As Integer
        Return item1.Beginn.CompareTo(item2.Beginn)
    End Function

End Class
End Namespace
