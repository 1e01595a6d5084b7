' Holds filter criteria for protocol entries and tests one entry against them. IsMatch checks each
' criterion that is set (a non-empty string, a value present or a non-empty list) and returns
' False at the first mismatch. Criteria that are not set are skipped. Date bounds compare calendar
' dates only, and ZeitKriterium decides whether they apply to the check-out date, the check-in
' date or an availability window.
Namespace Classes
Public Class ProtokollFilter
    Public Property MitarbNr As String

    Public Property FM_Index As Integer?

    Public Property GerätSuchbegriff As String

    ''' <summary>
    ''' Each key is "R" for a repair or "P" otherwise, followed by the project number, so "P1234"
    ''' means project 1234 that is not a repair. An empty key selects entries without a project
    ''' number.
    ''' </summary>
    Public Property AuftragKeys As List(Of String)


    Public Property DatumVon As DateTime?

    Public Property DatumBis As DateTime?

    Public Property ZeitKriterium As EnumProtokollZeitKriterium

    Public Property GeräteZustand As EnumGeräteZustandsFilter

    Public Function IsMatch(pProtokoll As DataObjects.ProtokollEintrag) As Boolean
        If pProtokoll Is Nothing Then Throw New ArgumentNullException(NameOf(pProtokoll))
        ' Mitarbeiter-Nummer filtern
        If Not String.IsNullOrEmpty(MitarbNr) Then
            ' An entry without Auslagerung yields Nothing here and is rejected whenever MitarbNr
            ' is set.
            If String.Equals(pProtokoll.Auslagerung?.Nummer, MitarbNr, StringComparison.OrdinalIgnoreCase) = False Then Return False
        End If
        ' Fahrzeug/Maschine
        If FM_Index.HasValue Then
            ' A missing Auslagerung gives Nothing, which never equals a set FM_Index, so such
            ' entries are rejected.
            If Not Nullable.Equals(pProtokoll.Auslagerung?.FM_Index, FM_Index) Then Return False
        End If
        ' Geräte-Suchbegriff
        If Not String.IsNullOrEmpty(GerätSuchbegriff) Then
            If String.IsNullOrEmpty(pProtokoll.Gerät?.Bezeichnung) Then Return False
            ' The search is a case-insensitive substring match, so "bohr" matches "Bohrhammer".
            If pProtokoll.Gerät.Bezeichnung.IndexOf(GerätSuchbegriff, StringComparison.OrdinalIgnoreCase) < 0 Then Return False
        End If
        ' Auftragsnummer filtern
        If IsNothing(AuftragKeys) = False AndAlso AuftragKeys.Count > 0 Then ' bedeutet dass Filterkriterium aktiv ist
            If String.IsNullOrEmpty(pProtokoll.Auslagerung?.PrjNr) Then
                ' The empty branch lets the entry continue to the later checks.
                If AuftragKeys.Any(Function(x) (String.IsNullOrEmpty(x))) Then

                Else
                    Return False
                End If
            Else
                ' For example, Reparatur = True with PrjNr "1234" passes only if the list contains
                ' "R1234".
                If AuftragKeys.Any(Function(x) (Not String.IsNullOrEmpty(x)) AndAlso (x.Substring(0, 1) = If(pProtokoll.Auslagerung?.Reparatur = True, "R", "P")) AndAlso (x.Substring(1) = pProtokoll.Auslagerung?.PrjNr)) = False Then Return False
            End If
        End If
        ' Datum-Von Bis filtern
        If ZeitKriterium = EnumProtokollZeitKriterium.AusgabeDatum Then
            If DatumVon.HasValue Then
                ' With either bound set, entries without a check-out date are excluded. Both
                ' bounds are inclusive.
                If ((pProtokoll.Auslagerung?.CheckOut).HasValue = False) OrElse ((pProtokoll.Auslagerung?.CheckOut).Value.Date < DatumVon.Value.Date) Then Return False
            End If
            If DatumBis.HasValue Then
                If ((pProtokoll.Auslagerung?.CheckOut).HasValue = False) OrElse ((pProtokoll.Auslagerung?.CheckOut).Value.Date > DatumBis.Value.Date) Then Return False
            End If
        End If
        If ZeitKriterium = EnumProtokollZeitKriterium.RückgabeDatum Then
            If DatumVon.HasValue Then
                ' The lower bound only applies once a check-in date exists, so items not yet
                ' returned pass it. The upper bound, however, rejects them.
                If (pProtokoll.Auslagerung?.CheckIn).HasValue = True Then
                    If (pProtokoll.Auslagerung?.CheckIn).Value.Date < DatumVon.Value.Date Then Return False
                End If
            End If
            If DatumBis.HasValue Then
                If (((pProtokoll.Auslagerung?.CheckIn).HasValue = False) OrElse ((pProtokoll.Auslagerung?.CheckIn).Value.Date > DatumBis.Value.Date)) Then Return False
            End If
        End If
        '<== zeitraum für nicht verfügbare Geräte  20210125
        If ZeitKriterium = EnumProtokollZeitKriterium.NichtVerfügbareGeräte Then
            ' The window keeps entries whose loan overlaps the period. With bounds on the 10th and
            ' 20th, a loan from the 5th to the 12th is kept, a return on the 8th is dropped, and
            ' an item still out stays.
            If DatumVon.HasValue Then
                If (pProtokoll.Auslagerung?.CheckIn).HasValue = True Then
                    If (pProtokoll.Auslagerung?.CheckIn).Value.Date < DatumVon.Value.Date Then Return False
                End If
            End If


            If DatumBis.HasValue Then

                If (pProtokoll.Auslagerung?.CheckOut).HasValue = False OrElse (pProtokoll.Auslagerung?.CheckOut).Value.Date > DatumBis.Value.Date Then Return False


            End If
        End If
        '==>
        'Geräte nach Defekt filtern  20200611
        If GeräteZustand = EnumGeräteZustandsFilter.NurDefekte Then
            ' Both device-state filters exclude entries that have no device.
            If IsNothing(pProtokoll.Gerät) Then Return False
            If pProtokoll.Gerät.Defekt = False Then Return False
        End If
        If GeräteZustand = EnumGeräteZustandsFilter.NurNichtDefekte Then
            If IsNothing(pProtokoll.Gerät) Then Return False
            If pProtokoll.Gerät.Defekt = True Then Return False
        End If

        Return True
    End Function
End Class
End Namespace
