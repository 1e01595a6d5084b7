' Builds and caches, in shared fields, the lookup data the planning screens read: settings,
' company address, holidays, companies, staff, categories, statuses, work orders, appointments and
' map entries. Each property getter loads its value on first access and keeps it until code
' assigns a new value; assigning Nothing makes the next read load it again. The builders depend on
' each other. Reading Arbeitsauftraege reloads Termine and Rubriken, and Termine reads
' Einstellungen. Both map lists read Arbeitsauftraege, and the real map also reads FirmenAdresse.
' So the first read of a map list can start the whole chain of service calls.
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports Common.VB.Data.Entities
Imports Telerik.Windows.Controls


Namespace Classes
Public Class AppData

#Region "AppData"

    ''' <summary>
    ''' Map entries with real address text. The first read triggers AdressenKarteErstellen, which in
    ''' turn may load FirmenAdresse, Arbeitsauftraege, Termine and Rubriken.
    ''' </summary>
    Public Shared Property AdressenKarte As List(Of ViewModels.AdresseKarteViewModel)
        Get
            If IsNothing(_AdressenKarte) Then
                _AdressenKarte = AdressenKarteErstellen()
            End If

            Return _AdressenKarte
        End Get
        Set(value As List(Of ViewModels.AdresseKarteViewModel))
            _AdressenKarte = value
        End Set
    End Property
    Private Shared _AdressenKarte As List(Of ViewModels.AdresseKarteViewModel)


    ''' <summary>
    ''' Map entries placed on fixed demo coordinates instead of real addresses. They are built from
    ''' the same work-order list as AdressenKarte.
    ''' </summary>
    Public Shared Property AdressenKarteDemo As List(Of ViewModels.AdresseKarteViewModel)
        Get
            If IsNothing(_AdressenKarteDemo) Then
                _AdressenKarteDemo = AdressenKarteDemoErstellen()
            End If
            Return _AdressenKarteDemo
        End Get
        Set(value As List(Of ViewModels.AdresseKarteViewModel))
            _AdressenKarteDemo = value
        End Set
    End Property
    Private Shared _AdressenKarteDemo As List(Of ViewModels.AdresseKarteViewModel)


    ''' <summary>
    ''' Building this list assigns Nothing to Termine and Rubriken and reads them again. So the
    ''' first read, or any read after setting this property to Nothing, also replaces those two
    ''' caches.
    ''' </summary>
    Public Shared Property Arbeitsauftraege As List(Of ViewModels.ArbeitsauftragViewModel)
        Get
            If IsNothing(_Arbeitsauftraege) Then
                _Arbeitsauftraege = ArbeitsauftraegeErstellen()
            End If

            Return _Arbeitsauftraege
        End Get
        Set(value As List(Of ViewModels.ArbeitsauftragViewModel))
            _Arbeitsauftraege = value
        End Set
    End Property
    Private Shared _Arbeitsauftraege As List(Of ViewModels.ArbeitsauftragViewModel)

    Public Const AuswahlDokuTypArbeitsauftrag As String = "Arbeitsaufträge"

    ''' <summary>
    ''' These category codes are compared with a document's KategorieCodexID to set
    ''' IstArbeitsauftrag or IstBesuchsbericht on each work order.
    ''' </summary>
    Public Const AuswahlDokuTypArbeitsauftragKategorieCodexID As String = "I03"

    Public Const AuswahlDokuTypBesuchsbericht As String = "Besuchsberichte"

    Public Const AuswahlDokuTypBesuchsberichtKategorieCodexID As String = "I19"

    ''' <summary>
    ''' Holds the two document-type labels, work orders first. The list is created in code and makes
    ''' no service call.
    ''' </summary>
    Public Shared Property Auswahl As List(Of String)
        Get
            If IsNothing(_Auswahl) Then
                _Auswahl = New List(Of String)
                _Auswahl.Add(AuswahlDokuTypArbeitsauftrag)
                _Auswahl.Add(AuswahlDokuTypBesuchsbericht)
            End If

            Return _Auswahl
        End Get
        Set(value As List(Of String))
            _Auswahl = value
        End Set
    End Property
    Private Shared _Auswahl As List(Of String)


    ''' <summary>
    ''' Status values from the service, minus "storniert", compared ignoring case. If the service
    ''' returns Nothing, the builder's Where call fails when the list is first read.
    ''' </summary>
    Public Shared Property BearbStatus As List(Of String)
        Get
            If IsNothing(_BearbStatus) Then
                _BearbStatus = BearbStatusErstellen()
            End If

            Return _BearbStatus
        End Get
        Set(value As List(Of String))
            _BearbStatus = value
        End Set
    End Property
    Private Shared _BearbStatus As List(Of String)


    Public Shared Property Einstellungen As XAPMGlobalEinstellungen
        Get
            ' If the service returns Nothing, an empty settings object is cached instead. The
            ' getter therefore never hands Nothing to callers such as TermineErstellen.
            If IsNothing(_Einstellungen) Then
                _Einstellungen = AppDataService.GetWinGALLENEXEinstellungen
                If IsNothing(_Einstellungen) Then
                    _Einstellungen = New XAPMGlobalEinstellungen
                End If
            End If
            Return _Einstellungen
        End Get
        Set(value As XAPMGlobalEinstellungen)
            _Einstellungen = value
        End Set
    End Property
    Private Shared _Einstellungen As XAPMGlobalEinstellungen


    Public Shared Property Feiertage As List(Of DataObjectFeiertag)
        Get
            ' The list is stored in GlobalData rather than a field of this class, so other code
            ' that reads or clears GlobalData.Feiertage sees the same value. Loading it also
            ' forces FirmenAdresse to load.
            If IsNothing(GlobalData.Feiertage) Then
                GlobalData.Feiertage = AppDataService.GetFeiertage(FirmenAdresse)
            End If
            Return GlobalData.Feiertage
        End Get
        Set(value As List(Of DataObjectFeiertag))
            GlobalData.Feiertage = value
        End Set
    End Property


    Public Shared Property Firmen As List(Of VelvelorFirma)
        Get
            ' If the service returns Nothing, the field stays Nothing and every later read calls
            ' the service again. The same holds for Mitarbeiter, StandardProjekte and
            ' MitarbeiterAbwesenheiten.
            If IsNothing(_Firmen) Then
                _Firmen = AppDataService.GetFirmen
            End If
            Return _Firmen
        End Get
        Set(value As List(Of VelvelorFirma))
            _Firmen = value
        End Set
    End Property
    Private Shared _Firmen As List(Of VelvelorFirma)


    Public Shared Property FirmenAdresse As FirmenAdresse
        Get
            ' Like Einstellungen, this falls back to an empty FirmenAdresse, so callers get an
            ' object even when no company address is stored.
            If IsNothing(_FirmenAdresse) Then
                _FirmenAdresse = AppDataService.GetFirmenAdresse
                If IsNothing(_FirmenAdresse) Then
                    _FirmenAdresse = New FirmenAdresse
                End If
            End If
            Return _FirmenAdresse
        End Get
        Set(value As FirmenAdresse)
            _FirmenAdresse = value
        End Set
    End Property
    Private Shared _FirmenAdresse As FirmenAdresse


    Public Shared Property Mitarbeiter As List(Of Mitarbeiter)
        Get
            If IsNothing(_Mitarbeiter) Then
                _Mitarbeiter = AppDataService.GetMitarbeiter
            End If
            Return _Mitarbeiter
        End Get
        Set(value As List(Of Mitarbeiter))
            _Mitarbeiter = value
        End Set
    End Property
    Private Shared _Mitarbeiter As List(Of Mitarbeiter)

    Private Shared _MitarbeiterSelection As List(Of MitarbeiterSelection)

    Public Shared Property Rubriken As List(Of ViewModels.RubrikViewModel)
        Get
            If IsNothing(_Rubriken) Then
                _Rubriken = RubrikenErstellen()
            End If

            Return _Rubriken
        End Get
        Set(value As List(Of ViewModels.RubrikViewModel))
            _Rubriken = value
        End Set
    End Property
    Private Shared _Rubriken As List(Of ViewModels.RubrikViewModel)


    Public Shared Property StandardProjekte As List(Of PlanBzpProjektStandard)
        Get
            If IsNothing(_StandardProjekte) Then
                _StandardProjekte = AppDataService.GetStandardProjekte
            End If

            Return _StandardProjekte
        End Get
        Set(value As List(Of PlanBzpProjektStandard))
            _StandardProjekte = value
        End Set
    End Property
    Private Shared _StandardProjekte As List(Of PlanBzpProjektStandard)


    ''' <summary>
    ''' Appointments starting from a cutoff that lies ArbAufAlleFristMonate months before today; see
    ''' TermineErstellen.
    ''' </summary>
    Public Shared Property Termine As List(Of ArbAufTermin)
        Get
            If IsNothing(_Termine) Then
                _Termine = TermineErstellen()
            End If

            Return _Termine
        End Get
        Set(value As List(Of ArbAufTermin))
            _Termine = value
        End Set
    End Property
    Private Shared _Termine As List(Of ArbAufTermin)


    Public Shared Property MitarbeiterAbwesenheiten As List(Of PlanProjektdaten)
        Get
            If IsNothing(_MitarbeiterAbwesenheiten) Then
                _MitarbeiterAbwesenheiten = AppDataService.GetMitarbeiterAbwesenheiten()
            End If
            Return _MitarbeiterAbwesenheiten
        End Get
        Set(value As List(Of PlanProjektdaten))
            _MitarbeiterAbwesenheiten = value
        End Set
    End Property
    Private Shared _MitarbeiterAbwesenheiten As List(Of PlanProjektdaten)

#End Region

#Region "Funktionen"

    ''' <summary>
    ''' Gives qualifying work orders one of ten fixed coordinates, in list order. It does not call
    ''' the address services.
    ''' </summary>
    Private Shared Function AdressenKarteDemoErstellen() As List(Of ViewModels.AdresseKarteViewModel)
        Dim locations As List(Of Telerik.Windows.Controls.Map.Location) = New List(Of Telerik.Windows.Controls.Map.Location)
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.12576, .Longitude = 8.67400})
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.11954, .Longitude = 8.67962})
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.12008, .Longitude = 8.67784})
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.11848, .Longitude = 8.68000})
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.11932, .Longitude = 8.68169})
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.120769, .Longitude = 8.677570})
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.12143, .Longitude = 8.68306})
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.1216, .Longitude = 8.67268})
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.12476, .Longitude = 8.67058})
        locations.Add(New Telerik.Windows.Controls.Map.Location() With {.Latitude = 50.12428, .Longitude = 8.67752})

        Dim i As Integer = 0

        Dim adressenKarte As New List(Of ViewModels.AdresseKarteViewModel)

        ' Only orders whose document exists and whose status is exactly "geplant" or "ungeplant"
        ' (case-sensitive) get a map entry. The counter i advances only for these orders, so
        ' skipped orders use no coordinate.
        For Each auftrag As ViewModels.ArbeitsauftragViewModel In Arbeitsauftraege
            If Not IsNothing(auftrag.Dokument) _
                AndAlso (auftrag.Dokument.BearbStatus = "geplant" _
                         Or auftrag.Dokument.BearbStatus = "ungeplant") Then
                Dim projektNr As String = String.Empty
                If Not String.IsNullOrWhiteSpace(auftrag.AuftragKey) Then
                    projektNr = auftrag.AuftragKey
                    ' Removes a single leading P or R for display. For example, "P1234" is shown
                    ' as "Projekt: 1234", while a key without either prefix is shown unchanged.
                    If projektNr.StartsWith("P") Or projektNr.StartsWith("R") Then
                        projektNr = projektNr.Substring(1)
                    End If
                End If

                Dim LocationKarte As Telerik.Windows.Controls.Map.Location
                ' The eleventh and later qualifying orders all get latitude 0 and longitude 0,
                ' because only ten coordinates exist.
                If i >= locations.Count Then
                    LocationKarte = New Telerik.Windows.Controls.Map.Location() With {.Latitude = 0.0, .Longitude = 0.0}
                Else
                    LocationKarte = locations(i)
                End If

                adressenKarte.Add(New ViewModels.AdresseKarteViewModel With {
                    .AuftragKey = auftrag.AuftragKey,
                    .Adresse = String.Empty,
                    .Bezeichnung = $"Projekt: {projektNr}" & vbCrLf & $"{auftrag.Dokument.Schlagworte}",
                    .BearbStatus = auftrag.Dokument.BearbStatus,
                    .Location = LocationKarte,
                    .Firma = False
                })

                i += 1
            End If
        Next

        ' The first order entry is turned into the company marker: Firma becomes True and its
        ' label is replaced. So in the demo, the first qualifying order is never shown as itself.
        If adressenKarte.Count > 0 Then
            With adressenKarte(0)
                .Firma = True
                .Bezeichnung = "Firmenadresse"
            End With
        End If

        Return adressenKarte
    End Function

    ''' <summary>
    ''' Builds the real map list in three steps: a company entry, one entry per qualifying work
    ''' order, then address and label text copied in from the project and repair records. Locations
    ''' are left at their default values here.
    ''' </summary>
    Private Shared Function AdressenKarteErstellen() As List(Of ViewModels.AdresseKarteViewModel)
        Dim adressenkarte As New List(Of ViewModels.AdresseKarteViewModel)

        ' The FirmenAdresse getter never returns Nothing, so this branch runs every time and the
        ' company entry is always at index 0. Parts are trimmed and joined only when present. For
        ' example, street "A", PLZ "1", Ort "B" give "A, 1 B"; with the street missing the result
        ' is "1 B".
        If Not IsNothing(FirmenAdresse) Then
            Dim adresse As String = String.Empty
            If Not String.IsNullOrWhiteSpace(FirmenAdresse.Straße) Then
                adresse += FirmenAdresse.Straße.Trim & ", "
            End If
            If Not String.IsNullOrWhiteSpace(FirmenAdresse.PLZ) Then
                adresse += FirmenAdresse.PLZ.Trim & " "
            End If
            If Not String.IsNullOrWhiteSpace(FirmenAdresse.Ort) Then
                adresse += FirmenAdresse.Ort.Trim
            End If

            Dim AdresseKarte As New ViewModels.AdresseKarteViewModel With {
                .AuftragKey = "F",
                .Adresse = adresse,
                .Bezeichnung = $"Firmenadresse:" & vbCrLf & $"{adresse}",
                .Location = New Telerik.Windows.Controls.Map.Location() With {.Latitude = 0, .Longitude = 0},
                .Firma = True
            }
            adressenkarte.Add(AdresseKarte)
        End If

        ' Uses the same status filter as the demo. Bezeichnung and Adresse start empty and stay
        ' empty unless a matching project or repair record is found below.
        For Each auftrag As ViewModels.ArbeitsauftragViewModel In Arbeitsauftraege
            If Not IsNothing(auftrag.Dokument) _
                AndAlso (auftrag.Dokument.BearbStatus = "geplant" _
                         Or auftrag.Dokument.BearbStatus = "ungeplant") Then
                adressenkarte.Add(New ViewModels.AdresseKarteViewModel With {
                    .AuftragKey = auftrag.AuftragKey,
                    .ArbAufRubrikGUID = auftrag.ArbAufRubrikGUID,
                    .Adresse = String.Empty,
                    .Bezeichnung = String.Empty,
                    .BearbStatus = auftrag.Dokument.BearbStatus,
                    .KategoreCodexID = auftrag.Dokument.KategorieCodexID,
                    .Location = New Telerik.Windows.Controls.Map.Location,
                    .Firma = False
                })
            End If
        Next

        Dim adressenMaske As New List(Of Common.VB.Data.Entities.IVormaske)
        Dim feldnamen As New List(Of String)
        feldnamen.AddRange({"PrjNr", "BAdresse", "HStraße", "HPLZ", "HOrt", "PrjSuchbegriff"})
        ' Takes the keys that start with "P", strips the prefix, removes duplicates and fetches
        ' those projects with only the listed fields. The company key "F" matches neither prefix,
        ' so it is never looked up.
        Dim projekte As List(Of PrjVormaske) = AppDataService.GetProjekteByPrjNrs(adressenkarte.Where(Function(ak) Not String.IsNullOrEmpty(ak.AuftragKey) AndAlso ak.AuftragKey.StartsWith("P")).Select(Function(ak) ak.AuftragKey.Substring(1)).Distinct.ToList, feldnamen)
        adressenMaske.AddRange(projekte)

        feldnamen = New List(Of String)
        feldnamen.AddRange({"RepNr", "BAdresse", "HStraße", "HPLZ", "HOrt", "RepSuchbegriff"})
        ' Does the same for repairs, using keys that start with "R" and the repair field names.
        Dim reparaturen As List(Of RepVormaske) = AppDataService.GetReparaturenByRepNrs(adressenkarte.Where(Function(ak) Not String.IsNullOrEmpty(ak.AuftragKey) AndAlso ak.AuftragKey.StartsWith("R")).Select(Function(ak) ak.AuftragKey.Substring(1)).Distinct.ToList, feldnamen)
        adressenMaske.AddRange(reparaturen)

        ' AdressenKarte auffüllen
        Dim am As Common.VB.Data.Entities.IVormaske
        For Each am In adressenMaske
            Dim badresse As String = ""
            ' The billing address without phone is preferred. Only when it is blank is the address
            ' built from the H street, PLZ and town fields, in the same "street, PLZ town" form as
            ' the company address.
            If Not String.IsNullOrWhiteSpace(am.BAdresseOhneTel) Then
                badresse = am.BAdresseOhneTel
            Else
                If Not String.IsNullOrWhiteSpace(am.HStraße) Then
                    badresse += am.HStraße & ", "
                End If
                If Not String.IsNullOrWhiteSpace(am.HPLZ) Then
                    badresse += am.HPLZ & " "
                End If
                If Not String.IsNullOrWhiteSpace(am.HOrt) Then
                    badresse += am.HOrt
                End If
            End If

            ' The label is the project or repair number, followed on a new line by the search term
            ' when one is present.
            Dim bezeichnung As String = am.PrjRepNr
            If Not String.IsNullOrWhiteSpace(am.Suchbegriff) Then
                bezeichnung += vbCrLf & am.Suchbegriff
            End If

            ' Rebuilds the map key from the record: a repair numbered 77 matches entries with key
            ' "R77", and project 77 matches "P77". Every entry with that key is updated, so
            ' several orders for one project share the same text.
            Dim akList As List(Of ViewModels.AdresseKarteViewModel) = adressenkarte.FindAll(Function(fc) fc.AuftragKey = $"{If(am.IstReparatur, "R", "P")}{am.PrjRepNr}")

            If Not IsNothing(akList) Then
                For Each ak In akList
                    ak.Bezeichnung = bezeichnung
                    ' Line breaks in the billing address become single spaces, so the address is
                    ' one line while the label may keep its line break.
                    ak.Adresse = badresse.Replace(vbCrLf, Space(1))
                Next
            End If
        Next

        Return adressenkarte
    End Function

    Private Shared Function ArbeitsauftraegeErstellen() As List(Of ViewModels.ArbeitsauftragViewModel)
        ' Collects the distinct order GUIDs from the appointments that GetTermine returns when
        ' both arguments are Nothing.
        Dim termineGUIDs As List(Of String) = AppDataService.GetTermine(Nothing, Nothing).Select(Function(t) t.ArbeitsauftragGUID).Distinct.ToList
        ' Assigning Nothing makes the next read of Termine call TermineErstellen. That gives only
        ' the appointments from the cutoff date on.
        Termine = Nothing
        Dim ArbeitsauftraegeMitTerminGUIDs As List(Of String) = Termine.Select(Function(t) t.ArbeitsauftragGUID).Distinct.ToList
        ' Orders that appear in the first appointment result but not in the reloaded, cut-off
        ' list. With ArbAufAlleFristMonate set to 6, an order whose appointments all lie more than
        ' six months back ends up here.
        Dim ArbeitsauftraegeOhneTerminGUIDs As List(Of String) = termineGUIDs.Except(ArbeitsauftraegeMitTerminGUIDs).ToList
        ' An order is dropped only if it is in the "ohne Termin" set. Orders with a recent
        ' appointment are kept, and so are orders that appear in neither appointment result.
        Dim arbeitsauftraege As List(Of Arbeitsauftrag) = AppDataService.GetArbeitsauftraege.Where(Function(a) ArbeitsauftraegeMitTerminGUIDs.Contains(a.ArbeitsauftragGUID) OrElse Not ArbeitsauftraegeOhneTerminGUIDs.Contains(a.ArbeitsauftragGUID)).ToList
        Dim arbeitsauftraegeViewModel As List(Of ViewModels.ArbeitsauftragViewModel) = arbeitsauftraege.Select(Function(a) New ViewModels.ArbeitsauftragViewModel(a)).ToList
        Dim alleDokumentGUIDs = arbeitsauftraegeViewModel.Select(Function(a) a.DokumentGUID).Distinct.ToList
        Dim alleDokumente As List(Of Dokumentenmanagement.API.Dokument) = AppDataService.GetDmsDokumenteByDokumentGUIDs(alleDokumentGUIDs)
        ' Documents are loaded in one call for all distinct GUIDs and matched by DokumentGUID. An
        ' order with no matching document gets Nothing, and later filters skip it.
        arbeitsauftraegeViewModel.ForEach(Sub(a) a.Dokument = alleDokumente.FirstOrDefault(Function(d) d.DokumentGUID = a.DokumentGUID))

        ' Forces a fresh load of Rubriken before matching. An order whose ArbAufRubrikGUID has no
        ' category gets Nothing as its Rubrik.
        Rubriken = Nothing
        arbeitsauftraegeViewModel.ForEach(Sub(a) a.Rubrik = Rubriken.FirstOrDefault(Function(r) r.ArbAufRubrikGUID = a.ArbAufRubrikGUID))

        ' Both flags are reset first. Then at most one is set, from the document's category code.
        ' Orders without a document, or with any other code, end with both flags False.
        For Each a As ViewModels.ArbeitsauftragViewModel In arbeitsauftraegeViewModel
            a.IstArbeitsauftrag = False
            a.IstBesuchsbericht = False
            If Not IsNothing(a.Dokument) Then
                Select Case a.Dokument.KategorieCodexID
                    Case AuswahlDokuTypArbeitsauftragKategorieCodexID
                        a.IstArbeitsauftrag = True
                    Case AuswahlDokuTypBesuchsberichtKategorieCodexID
                        a.IstBesuchsbericht = True
                End Select
            End If
        Next

        Return arbeitsauftraegeViewModel
    End Function

    Private Shared Function BearbStatusErstellen() As List(Of String)
        Dim bearbStati As List(Of String) = AppDataService.GetBearbStatus
        Return bearbStati.Where(Function(x) Not String.Equals(x, "storniert", StringComparison.OrdinalIgnoreCase)).ToList
    End Function

    Private Shared Function RubrikenErstellen() As List(Of ViewModels.RubrikViewModel)
        Dim rubriken As List(Of ArbAufRubrik) = AppDataService.GetRubriken
        ' Wraps each category from the service in a view model, in the order the service returns
        ' them.
        Return rubriken.Select(Function(r) New ViewModels.RubrikViewModel(r)).ToList
    End Function

    Private Shared Function TermineErstellen() As List(Of ArbAufTermin)
        ' AddMonths moves back by whole calendar months and clamps the day to the last valid day
        ' of the target month. A setting of 0 uses today as the lower bound, and the Nothing upper
        ' bound is passed through to GetTermine.
        Dim von As Date = Date.Today.AddMonths(-Einstellungen.ArbAufAlleFristMonate)
        Return AppDataService.GetTermine(von, Nothing)
    End Function

#End Region

End Class
End Namespace
