' Builds check-out protocol lists from the view loaded through viewAusleihDataTableAdapter, and
' adds helpers for copying project keys, splitting and joining a five-digit device number, and
' undoing a check-out. GetDataGeräteProtokoll narrows a given device list, clears the filter's
' AuftragKeys for one call to GetDataAuslagerungsProtokoll, and keeps only entries whose device
' matches by IdentNummer. GetDataAuslagerungsProtokoll applies each set field of the
' ProtokollFilter in turn and wraps every remaining record in a ProtokollEintrag. Both protocol
' functions catch exceptions, show them with CdMsgBox.ShowErr and return the list built so far,
' while UndoCheckOut lets exceptions reach its caller.
Imports BaseDataAccess
Imports DataObjects
Imports SQL_DB_Interface

Namespace Classes
    Partial Public Class ProjektData

        ''' <summary>
        ''' Writes one line per selected project: R for a repair, otherwise P, followed by PrjNr, so
        ''' a non-repair project 1234 gives P1234. ProtokollViewModel.StartSearch builds its
        ''' AuftragKeys in the same form.
        ''' </summary>
        Public Shared Sub ucCopyPrjListToClipboard(ucList As UcProjektList)
            Dim clpBld As New Text.StringBuilder
            ucList.GetSelectedItems.ToList.ForEach(Sub(prj)
                                                       clpBld.AppendLine($"{If(prj.Reparatur, "R", "P")}{prj.PrjNr}")
                                                   End Sub)
            CommonPlanBZP.Common.VB.Methods.ClipboardSetText(clpBld)
        End Sub

        Public Shared Function GetDataGeräteProtokoll(pAlleGeräte As List(Of Gerät), pFilter As ProtokollFilter) As List(Of ProtokollEintrag)
            Dim Result As New List(Of ProtokollEintrag)
            Try
                If pFilter Is Nothing Then
                    Exit Try
                End If
                ' The key filter is switched off for the check-out query below, and the caller's
                ' AuftragKeys are put back afterwards.
                Dim _AuftragKeys = pFilter.AuftragKeys

                ' A device is kept when the state filter is Alle, or when the state is InklDefekte
                ' and the device is both IoToIntern and IstDefekteBG, or, under any state, when it
                ' is IoToExtern. A Nothing device list throws here and ends with the error message
                ' and an empty result.
                Dim _GeräteSuchliste = pAlleGeräte.Where(Function(g) (pFilter.GeräteZustand = EnumGeräteZustandsFilter.Alle) OrElse
                                                                     (pFilter.GeräteZustand = EnumGeräteZustandsFilter.InklDefekte AndAlso g.IoToIntern AndAlso g.IstDefekteBG) OrElse
                                                                      g.IoToExtern).ToList

                If Not pFilter.FM_Index Is Nothing Then
                    _GeräteSuchliste = _GeräteSuchliste.Where(Function(g) g.FM_Index = pFilter.FM_Index).ToList
                End If

                ' Terms shorter than two characters are ignored. The match is a case-insensitive
                ' substring test on FM_Bez, so "bo" keeps a device named "Bohrer".
                If Not (String.IsNullOrEmpty(pFilter.GerätSuchbegriff) OrElse pFilter.GerätSuchbegriff.Length < 2) Then
                    _GeräteSuchliste = _GeräteSuchliste.Where(Function(g) g.FM_Bez.ToLower.Contains(pFilter.GerätSuchbegriff.ToLower)).ToList
                End If

                ' With no device left, no query runs and the result stays empty.
                If _GeräteSuchliste.Count = 0 Then
                    Exit Try
                End If

                ' Restoring right after the call leaves the caller's filter unchanged.
                ' GetDataAuslagerungsProtokoll catches its own exceptions, so the restore line is
                ' always reached.
                pFilter.AuftragKeys = Nothing
                Dim _Auslagerungen = GetDataAuslagerungsProtokoll(pFilter)
                pFilter.AuftragKeys = _AuftragKeys

                ' Entries come out grouped in the order of the device list. A record whose
                ' IdentNummer matches two devices in the list is added once for each.
                _GeräteSuchliste.ForEach(Sub(g)
                                             With Result
                                                 .AddRange(
                                                    _Auslagerungen.Where(Function(e) e.Gerät.IdentNummer = g.IdentNummer) _
                                                                  .ToList)

                                             End With
                                         End Sub)
            Catch ex As Exception
                CdMsgBox.ShowErr(ex)
            End Try
            Return Result
        End Function

        Public Shared Function GetDataAuslagerungsProtokoll(pFilter As ProtokollFilter) As List(Of ProtokollEintrag)
            Dim Result As New List(Of ProtokollEintrag)
            Try


                ' FillByDatumSuche loads the whole view, and all filtering below happens in
                ' memory.
                Using _ViewAusleihData As New dsPlanzeiten.viewAusleihDataDataTable
                    Using _ViewAusleihDataTA As New dsPlanzeitenTableAdapters.viewAusleihDataTableAdapter With {.Connection = LVS_Data.Connection}
                        _ViewAusleihData.Clear()
                        ' A DataColumn rejects strings longer than its MaxLength, so raising the
                        ' limit on MA-Nr before the fill keeps long values in that column from
                        ' failing the load.
                        _ViewAusleihData.Columns("MA-Nr").MaxLength = 30000
                        _ViewAusleihDataTA.FillByDatumSuche(_ViewAusleihData)
                    End Using

                    Dim _AuslVerwListe As List(Of clsAuslagerung)
                    Dim _AuslVerwListeVorher As List(Of clsAuslagerung)
                    Dim _Mitarb As Mitarbeiter
                    Dim _MaVorher As Mitarbeiter

                    If Not pFilter Is Nothing Then

                        ' With an employee number, current records are the rows where AMNr matches
                        ' and previous ones the rows where RMNr matches. _Mitarb and _MaVorher
                        ' come from the first matching row only and are shared by every entry.
                        If Not pFilter.MitarbNr Is Nothing Then
                            'Auslagerungen des Mitarbeiters
                            _AuslVerwListe = _ViewAusleihData.Where(Function(r) r.AMNr = pFilter.MitarbNr).Select(Function(r) New clsAuslagerung(r.ID)).ToList
                            _AuslVerwListeVorher = _ViewAusleihData.Where(Function(r) r.RMNr = pFilter.MitarbNr).Select(Function(r) New clsAuslagerung(r.ID)).ToList
                            _Mitarb = _ViewAusleihData _
                                .Where(Function(r) r.AMNr = pFilter.MitarbNr) _
                                .Select(Function(r) New Mitarbeiter With {.Name1 = r.AlsName,
                                                                          .Vorname = r.AVName1,
                                                                          .Nummer = r.AMNr}) _
                                                                              .FirstOrDefault

                            ' Only rows with an RLVSNr are used for the previous employee. If no
                            ' such row exists, _MaVorher stays Nothing.
                            _MaVorher = _ViewAusleihData _
                                .Where(Function(r) r.RMNr = pFilter.MitarbNr And Not r.RLVSNr Is Nothing) _
                                .Select(Function(r) New Mitarbeiter With {.Name1 = r.RLName,
                                                                          .Vorname = r.RVName1,
                                                                          .Nummer = r.RMNr}) _
                                                                              .FirstOrDefault

                        Else

                            ' Without an employee number, rows with AuftragsNr 913 or 914 are left
                            ' out. Both employee fields take the first remaining row's employee,
                            ' so every entry shows that same person.
                            _AuslVerwListe = _ViewAusleihData.Where(Function(r) (r.AuftragsNr <> "913" And r.AuftragsNr <> "914")).Select(Function(r) New clsAuslagerung(r.ID)).ToList
                            _AuslVerwListeVorher = _AuslVerwListe

                            _Mitarb = _ViewAusleihData.Where(Function(r) r.AuftragsNr <> "913" And r.AuftragsNr <> "914").Select(Function(r) New Mitarbeiter With {.Name1 = r.AlsName,
                                                                                       .Vorname = r.AVName1,
                                                                                       .Nummer = r.AMNr}) _
                                                                                        .FirstOrDefault

                            _MaVorher = _Mitarb
                        End If

                        If Not pFilter.FM_Index Is Nothing Then
                            ' Only the first character of IdentNummer is compared, so FM_Index 3
                            ' keeps an IdentNummer starting with 3, and an index of two or more
                            ' digits matches nothing.
                            _AuslVerwListe = _AuslVerwListe.Where(Function(r) r.Gerät.IdentNummer.Substring(0, 1) = pFilter.FM_Index.ToString).ToList
                            _AuslVerwListeVorher = _AuslVerwListeVorher.Where(Function(r) r.Gerät.IdentNummer.Substring(0, 1) = pFilter.FM_Index.ToString).ToList
                        End If

                        If Not (String.IsNullOrEmpty(pFilter.GerätSuchbegriff) OrElse pFilter.GerätSuchbegriff.Length < 2) Then
                            _AuslVerwListe = _AuslVerwListe.Where(Function(r) r.Gerät.FM_Bez.ToLower.Contains(pFilter.GerätSuchbegriff.ToLower)).ToList
                            _AuslVerwListeVorher = _AuslVerwListeVorher.Where(Function(r) r.Gerät.FM_Bez.ToLower.Contains(pFilter.GerätSuchbegriff.ToLower)).ToList
                        End If

                        If Not pFilter.AuftragKeys Is Nothing Then
                            ' Auftragskey must equal one of the given keys exactly. A Nothing list
                            ' means no project restriction, while an empty list removes every
                            ' record.
                            _AuslVerwListe = _AuslVerwListe.Where(Function(r) pFilter.AuftragKeys.Contains(r.Auftragskey)).ToList
                            _AuslVerwListeVorher = _AuslVerwListeVorher.Where(Function(r) pFilter.AuftragKeys.Contains(r.AuftragskeyVorher)).ToList
                        End If

                        If pFilter.ZeitKriterium = EnumProtokollZeitKriterium.AusgabeVon Then
                            ' DatumVon is an inclusive lower bound, and DatumBis an inclusive
                            ' upper bound that is dropped when Nothing. Kein applies no time test.
                            ' For example, DatumVon set to a week ago with DatumBis Nothing keeps
                            ' every check-out from that moment on.
                            _AuslVerwListe = _AuslVerwListe.Where(Function(r) r.CheckOut >= pFilter.DatumVon AndAlso (r.CheckOut <= pFilter.DatumBis OrElse pFilter.DatumBis Is Nothing)).ToList
                        ElseIf pFilter.ZeitKriterium = EnumProtokollZeitKriterium.RückgabeVon Then
                            ' RückgabeVon applies the same bounds to CheckIn instead of CheckOut.
                            _AuslVerwListe = _AuslVerwListe.Where(Function(r) r.CheckIn >= pFilter.DatumVon AndAlso (r.CheckIn <= pFilter.DatumBis OrElse pFilter.DatumBis Is Nothing)).ToList
                            _AuslVerwListeVorher = _AuslVerwListeVorher.Where(Function(r) r.CheckInVorher >= pFilter.DatumVon AndAlso (r.CheckInVorher <= pFilter.DatumBis OrElse pFilter.DatumBis Is Nothing)).ToList
                        End If

                        ' Every state other than Alle keeps only records flagged IntDef;
                        ' InklDefekte and Defekte_ausgeben are treated the same here.
                        If pFilter.GeräteZustand <> EnumGeräteZustandsFilter.Alle Then
                            _AuslVerwListe = _AuslVerwListe.Where(Function(r) r.IntDef).ToList
                            _AuslVerwListeVorher = _AuslVerwListeVorher.Where(Function(r) r.IntDef).ToList
                        End If

                    End If

                    ' Each record becomes exactly one ProtokollEintrag, with the previous record
                    ' taken from LastAuslagerungVorher and the device and project from the record
                    ' itself. With no filter, _Mitarb and _MaVorher are never assigned and stay
                    ' Nothing.
                    _AuslVerwListe.ForEach(Sub(e)
                                               With Result
                                                   .AddRange((New clsAuslagerung() {e}).Select(Function(a) New ProtokollEintrag With {.Auslagerung = a,
                                                                                                                          .AuslagerungVorher = a.LastAuslagerungVorher,
                                                                                                                          .Gerät = a.Gerät,
                                                                                                                          .Mitarb = _Mitarb,
                                                                                                                          .MitarbVorher = _MaVorher,
                                                                                                                          .Projekt = a.Projekt}))
                                               End With
                                           End Sub)
                End Using
            Catch ex As Exception
                ' The error is shown to the user, and entries added before the failure are still
                ' returned.
                CdMsgBox.ShowErr(ex)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Pads the string from BZP.NumbersOnly with leading zeros to five characters and splits it
        ''' 1-2-2. So 1234 becomes 01234 with parts 0, 12, 34, while 123456 gives 1, 23, 45. A
        ''' failing call or conversion is swallowed, and every part not yet set stays Nothing.
        ''' </summary>
        Public Shared Function GetFMParts(SerienNr As String) As Tuple(Of Integer?, Integer?, Integer?)

            Dim Part1 As Integer?
            Dim Part2 As Integer?
            Dim Part3 As Integer?

            Try
                Part1 = BZP.NumbersOnly(SerienNr).PadLeft(5, "0").Substring(0, 1)
                Part2 = BZP.NumbersOnly(SerienNr).PadLeft(5, "0").Substring(1, 2)
                Part3 = BZP.NumbersOnly(SerienNr).PadLeft(5, "0").Substring(3, 2)
            Catch ex As Exception

            End Try

            Return New Tuple(Of Integer?, Integer?, Integer?)(Part1, Part2, Part3)
        End Function

        ''' <summary>
        ''' The second and third parts are padded to two digits, so 0, 12, 34 gives "01234" and
        ''' 5, 7, 3 gives "50703". A Nothing part adds no text.
        ''' </summary>
        Public Shared Function GetFMStringFromParts(Part1 As Integer?, Part2 As Integer?, Part3 As Integer?) As String
            ' PadLeft never shortens, so a Part1 of two or more digits makes the text longer than
            ' five characters: 12, 3, 4 gives 120304.
            Return $"{Part1}{Part2:00}{Part3:00}".PadLeft(5, "0")
        End Function

        Public Shared Function CheckLabelData(SerienNr As String, pLdnr As Long, pCheckOutable As Boolean, Optional Info As String = "", Optional ByVal pAuslagerung As clsAuslagerung = Nothing, Optional pProjekt As Projekt = Nothing) As String

            Dim AuftragsNr As String = "914"
            Dim Notizen As String = ""

            If Not String.IsNullOrEmpty(SerienNr) AndAlso SerienNr.Length < 5 Then

            End If


        End Function

        Public Shared Sub SpeichereEigenschaften(Gerät As Gerät)

            Gerät.SaveEigenschaften()

        End Sub

        ''' <summary>
        ''' Returns Nothing for ID 0 without touching the database. Otherwise it writes a new record
        ''' for the same device, then calls UndoCheckOut on the old ID, and returns the new record
        ''' wrapped in a clsAuslagerung.
        ''' </summary>
        Public Shared Function UndoCheckOut(pOldAuslageID As Long) As clsAuslagerung

            If pOldAuslageID = 0 Then Exit Function

            Dim _NewAuslageID As Long = 0

            Using _GVDB As New DS_DataTableAdapters.GeräteVerwaltungTableAdapter With {.Connection = LVS_Data.Connection}
                With _GVDB
                    Dim _GV As BZP.DS.GeräteVerwaltungDataTable = .GetDataByID(pOldAuslageID)

                    ' The value returned by this Fill overload is used as the new record's ID. The
                    ' new record gets the old device's IdentNr, a fresh LVS number and the current
                    ' time as CheckOut. The IdentNr comes from a second GetDataByID call, whose
                    ' first row must exist or the call throws.
                    _NewAuslageID = .Fill(_GV, Nothing, 914, 914, pOldAuslageID, .GetDataByID(pOldAuslageID)(0).FM_IdentNr, Nothing, Nothing, LVSNr:=LVS_Data.getNewLVSNr, CheckOut:=Date.Now)


                    ' This runs only after the new record has been written, so the old record is
                    ' changed only once its replacement exists.
                    .UndoCheckOut(pOldAuslageID, 2)

                End With
            End Using

            Return New clsAuslagerung(_NewAuslageID)

        End Function
    End Class
End Namespace
