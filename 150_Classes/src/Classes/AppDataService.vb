' Static loaders for the application's data, plus one settings update. The repository-backed
' methods follow one pattern. Each builds a fresh repository over AppSettings.DataAccess and hands
' it an empty string that the repository fills with error text. A non-empty text is turned into an
' Exception with a German message, and the inner exception carries that text. Document lookups go
' through the shared AppSettings.DokuMan interface instead, which must be set before they are
' called. Nothing is cached, so every call reads again.
Imports System.Reflection
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Dokumentenmanagement.API
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects

Namespace Classes

Public Class AppDataService

    ''' <summary>
    ''' A non-empty error string after GetList counts as a failed load; otherwise the list is
    ''' returned as the repository built it, with no filtering.
    ''' </summary>
    Public Shared Function GetArbeitsauftraege() As List(Of Arbeitsauftrag)
        Dim oRepository As New ArbeitsauftragRepository(AppSettings.DataAccess)
        Dim strError As String = ""
        Dim plisResult = oRepository.GetList(strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Arbeitsaufträge", New Exception(strError))
        End If

        Return plisResult
    End Function

    Public Shared Function GetBearbStatus() As List(Of String)
        ' FlattenHierarchy also picks up public constants declared in base classes. IsLiteral
        ' without IsInitOnly keeps only Const fields, so ReadOnly and ordinary shared fields are
        ' left out, and each constant's value is turned into a string with CStr.
        Dim arrFields = GetType(ArbAufBearbStatus).GetFields(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.FlattenHierarchy)
        Return arrFields.Where(Function(fi) fi.IsLiteral AndAlso Not fi.IsInitOnly).Select(Function(c) CStr(c.GetValue(Nothing))).ToList
    End Function

    Public Shared Function GetDmsDokumenteByDokumentGUIDs(
                                    plisDokumentGUIDs As List(Of String)
                                    ) As List(Of Dokument)

        If plisDokumentGUIDs Is Nothing Then Throw New ArgumentNullException("plisDokumentGUIDs")

        ' DokuMan is checked before the empty-list shortcut, so an uninitialised interface raises
        ' even when no GUIDs are asked for.
        If IsNothing(AppSettings.DokuMan) Then Throw New InvalidOperationException("Die Schnittstelle zu WinArchivDMS wurde noch nicht initialisiert.")

        Dim plisResult As List(Of Dokument) = Nothing

        ' An empty list returns a new empty list without a query; joining zero GUIDs would
        ' otherwise give the clause d.DokumentGUID='' rather than matching nothing.
        If plisDokumentGUIDs.Count = 0 Then
            plisResult = New List(Of Dokument)
        Else
            ' Nothing entries become empty strings, and each single quote is doubled so a GUID
            ' cannot close the SQL string literal early.
            Dim plisEscapedGUIDs = plisDokumentGUIDs.Select(Function(strGUID) If(strGUID, "").Replace("'", "''"))
            ' For GUIDs a and b with company number 3 this gives FirmenNr=3 AND
            ' (d.DokumentGUID='a' OR d.DokumentGUID='b'); the parentheses keep the company
            ' condition applied to every alternative.
            Dim strSql As String = $"FirmenNr={AppSettings.FirmenNr} AND (d.DokumentGUID='{String.Join("' OR d.DokumentGUID='", plisEscapedGUIDs)}')"
            plisResult = AppSettings.DokuMan.GetDokumenteBySQL(strSql, False, False)
            ' GetDokumenteBySQL reports failure through DokuMan.LastError rather than a return
            ' value, so it is read right after the call.
            If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                Throw New Exception("Fehler beim Laden der Dokumente", New Exception(AppSettings.DokuMan.LastError))
            End If
        End If

        Return plisResult
    End Function

    Public Shared Function GetFeiertage(pFirmenAdresse As FirmenAdresse) As List(Of DataObjectFeiertag)

        If pFirmenAdresse Is Nothing Then Throw New ArgumentNullException("pFirmenAdresse")

        ' Holidays are looked up from the address's NKZ, Bundesland and PLZ, and only for the
        ' current calendar year, so dates in other years get no holidays from this call.
        Dim plisResult = Feiertag.GetFeiertage(pFirmenAdresse.NKZ, pFirmenAdresse.Bundesland, pFirmenAdresse.PLZ, Date.Today.Year)
        ' Copies only Bezeichnung and Datum into new DataObjectFeiertag instances, keeping the
        ' order in which Feiertag.GetFeiertage returned them.
        Return (From f In plisResult Select New DataObjectFeiertag With {.Bezeichnung = f.Bezeichnung, .Datum = f.Datum}).ToList

    End Function

    ''' <summary>
    ''' Delegates to PlanBZPData without the error-string check the repository methods use.
    ''' </summary>
    Public Shared Function GetFirmen() As List(Of VelvelorFirma)
        Return PlanBZPData.GetDataFirmen()
    End Function

    Public Shared Function GetFirmenAdresse() As FirmenAdresse
        Dim oRepository As New FirmenAdresseRepository(AppSettings.DataAccess)
        Dim strError As String = ""
        Dim oResult = oRepository.Get(strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Firmen-Adresse", New Exception(strError))
        End If

        Return oResult
    End Function

    Public Shared Function GetMitarbeiter() As List(Of Mitarbeiter)
        Dim oRepository As New VelvelorMitarbeiterRepository(AppSettings.DataAccess)
        Dim strError As String = ""
        Dim plisResult = oRepository.GetList(strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Mitarbeiter", New Exception(strError))
        End If

        Return plisResult
    End Function

    Public Shared Function GetMitarbeiterAbwesenheiten() As List(Of PlanProjektdaten)
        Dim oRepository As New PlanProjektdatenRepository(AppSettings.DataAccess)
        Dim strError As String = ""

        ' Passes the fixed project number "99999999" and a window from one year before today to
        ' one year after today; absences outside that two-year span are not returned.
        Dim plisResult = oRepository.GetListByPrjNrTypZeitraum("99999999", False, 0, DateAdd(DateInterval.Year, -1, Date.Today), DateAdd(DateInterval.Year, 1, Date.Today), strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Mitarbeiter-Abwesenheiten", New Exception(strError))
        End If

        Return plisResult
    End Function

    Public Shared Function GetProjekteByPrjNrs(
                                plisPrjNrs As List(Of String),
                                Optional plisPropertiesFilter As List(Of String) = Nothing
                                ) As List(Of PrjVormaske)

        Dim oRepository As New PrjVormaskeRepository(AppSettings.DataAccess)
        ' Each given property name is added to the new repository's PropertiesFilter before the
        ' query; Nothing skips this step, and an empty list adds nothing.
        If Not IsNothing(plisPropertiesFilter) Then
            plisPropertiesFilter.ForEach(Sub(prop)
                                             oRepository.PropertiesFilter.Add(prop)
                                         End Sub)
        End If

        Dim strError As String = ""
        Dim plisResult = oRepository.GetListByPrjNrList(plisPrjNrs, strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Projekte", New Exception(strError))
        End If

        Return plisResult
    End Function

    Public Shared Function GetReparaturenByRepNrs(
                                plisRepNrs As List(Of String),
                                Optional plisPropertiesFilter As List(Of String) = Nothing
                                ) As List(Of RepVormaske)

        Dim oRepository As New RepVormaskeRepository(AppSettings.DataAccess)
        If Not IsNothing(plisPropertiesFilter) Then
            plisPropertiesFilter.ForEach(Sub(prop)
                                             oRepository.PropertiesFilter.Add(prop)
                                         End Sub)
        End If

        Dim strError As String = ""
        Dim plisResult = oRepository.GetListByRepNrList(plisRepNrs, strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Reparaturen", New Exception(strError))
        End If

        Return plisResult
    End Function

    Public Shared Function GetRubriken() As List(Of ArbAufRubrik)
        Dim oRepository As New ArbAufRubrikRepository(AppSettings.DataAccess)
        Dim strError As String = ""
        Dim plisResult = oRepository.GetList(strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Rubriken", New Exception(strError))
        End If

        ' Categories with a null or empty Farbe get the hex colour #FF0000 (red) in the returned
        ' objects, so callers always receive a colour string; this method does not write the
        ' change back.
        For Each oRubrik In plisResult
            If String.IsNullOrEmpty(oRubrik.Farbe) Then
                oRubrik.Farbe = "#FF0000"
            End If
        Next

        Return plisResult
    End Function

    Public Shared Function GetStandardProjekte() As List(Of PlanBzpProjektStandard)
        Dim oRepository As New PlanBzpProjektStandardRepository(AppSettings.DataAccess)
        Dim strError As String = ""
        Dim plisResult = oRepository.GetList(strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Standard-Projekte", New Exception(strError))
        End If

        Return plisResult
    End Function

    Public Shared Function GetTermine(
                        datDatumVon As Date?, datDatumBis As Date?
                        ) As List(Of ArbAufTermin)

        Dim oRepository As New ArbAufTerminRepository(AppSettings.DataAccess)
        Dim strError As String = ""
        ' The nullable bounds are passed on unchanged, so a Nothing bound is handled entirely by
        ' GetListByZeitraum.
        Dim plisResult = oRepository.GetListByZeitraum(datDatumVon, datDatumBis, strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Termine", New Exception(strError))
        End If

        Return plisResult
    End Function

    Public Shared Function GetWinGALLENEXEinstellungen() As XAPMGlobalEinstellungen
        Dim oRepository As New XAPMGlobalEinstellungenRepository(AppSettings.DataAccess)
        Dim strError As String = ""
        ' The settings are read under key 0. UpdateWinGALLENEXEinstellungen writes under the same key,
        ' so both must stay in step.
        Dim oResult = oRepository.Get(0, strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der WinGALLENEX-Einstellungen", New Exception(strError))
        End If

        Return oResult
    End Function

    Public Shared Sub UpdateWinGALLENEXEinstellungen(
                                                pEinst As XAPMGlobalEinstellungen,
                                                Optional plisPropFilter As List(Of String) = Nothing
                                                )
        ' Rejects Nothing before a repository is created, so no update is attempted.
        If pEinst Is Nothing Then Throw New ArgumentNullException("pEinst")

        Dim oRepository As New XAPMGlobalEinstellungenRepository(AppSettings.DataAccess)
        ' Property names in plisPropFilter go into the repository's PropertiesFilter before
        ' Update; Nothing leaves the filter as a new repository starts it.
        If Not IsNothing(plisPropFilter) Then
            plisPropFilter.ForEach(Sub(strProp)
                                       oRepository.PropertiesFilter.Add(strProp)
                                   End Sub)
        End If
        Dim strError As String = ""
        oRepository.Update(pEinst, 0, strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Aktualisieren der WinGALLENEX-Einstellungen", New Exception(strError))
        End If
    End Sub

End Class

End Namespace
