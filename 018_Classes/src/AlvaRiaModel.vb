' Runs one import or export: ExecuteImportExport copies the caller's arguments into the shared
' AppSettings, sets up data access and the document-management connection, then dispatches by
' mode. Both modes build their table object through TabelleErzeugen from those settings, so
' SetAppSettings must run before either mode. Export reads the database and writes the file in a
' single call. Import is split over two calls that share the module-level BuchungenImport list:
' the first call fills it from the file, and the second writes it to the database and empties it.
' Errors from these steps are caught and returned inside an AlvaRiaResult.
Imports System.IO
Imports System.Windows
Imports Common.VB.Classes
Imports System.Transactions
Imports Common.VB.Classes.Transactions
Imports Interfaces
Imports Classes

Public Module AlvaRiaModel

#Region "Properties"

    ''' <summary>
    ''' Holds the records read from the file by the first import call until the second call writes
    ''' them to the database. It is emptied after a successful write and after any failure, so a
    ''' later call starts over by reading the file.
    ''' </summary>
    Public Property BuchungenImport As New List(Of Dictionary(Of String, Object))

    ''' <summary>
    ''' Shared progress state: each run sets StepsCount to 10, and CurrentStep moves toward that
    ''' value.
    ''' </summary>
    Public Property Progress As New ProgressViewModel

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns early with the settings error if SetAppSettings failed. Otherwise the mode, compared
    ''' without regard to case, picks import or export. Any other mode falls through and returns the
    ''' error-free Info result, so nothing is imported or exported.
    ''' </summary>
    Public Function ExecuteImportExport(ByVal parguments As AlvaRiaArguments) As AlvaRiaResult
        Dim result As AlvaRiaResult = SetAppSettings(parguments)
        If Not IsNothing(result.Error) Then
            Return result
        End If


        Select Case UCase(AppSettings.Modus)
            Case "IMPORT"
                Return ExecuteImport()
            Case "EXPORT"
                Return ExecuteExport()
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Any exception is caught and returned in result.Error rather than propagated. This includes
    ''' the ArgumentExceptions thrown below for an unknown database type or an empty data directory.
    ''' </summary>
    Private Function SetAppSettings(parguments As AlvaRiaArguments) As AlvaRiaResult
        Dim result As New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.Info)

        Try
            AppSettings.WDUserDisplayName = parguments.WDUserDisplayName
            AppSettings.UserNr = parguments.UserNr
            AppSettings.DateiPfad = parguments.DateiPfad
            AppSettings.OrdnerPfad = parguments.OrdnerPfad
            AppSettings.Modus = parguments.Modus
            AppSettings.Tabelle = parguments.Tabelle

            ' For every table except payment terms, the customer range is reset to the full
            ' seven-digit span from 0000000 to 9999999.
            If Not UCase(AppSettings.Tabelle).Equals("ZAHLUNGSBEDINGUNGEN") Then
                AppSettings.KundenNrNachSachkonto = parguments.KundenNrNachSachkonto
                AppSettings.KundenNrSachkontoAuffuellen = parguments.KundenNrSachkontoAuffuellen
                AppSettings.KundenNrVon = "0000000"
                AppSettings.KundenNrBis = "9999999"
            End If

            ' AdressArt is only taken from the arguments for DEBITOREN/KREDITOREN and BUCHUNGSSTAPEL.
            Select Case UCase(AppSettings.Tabelle)
                Case "DEBITOREN/KREDITOREN"
                    AppSettings.AdressArt = parguments.AdressArt
                Case "BUCHUNGSSTAPEL"
                    AppSettings.AdressArt = parguments.AdressArt
                    ' The tables take the dates as yyyyMMdd text (the batch header parses that form).
                    AppSettings.Datum_von = parguments.DatumVon.ToString("yyyyMMdd")
                    AppSettings.Datum_bis = parguments.DatumBis.ToString("yyyyMMdd")
                    ' Currency is fixed to EUR, and the batch label and posting text start empty
                    ' for every batch run.
                    AppSettings.WKZ = "EUR"
                    AppSettings.BezeichnungBuchungsstapel = ""
                    AppSettings.Buchungstext = ""
                    AppSettings.StandardBankkonto = parguments.StandardBankKonto
                    AppSettings.Kostenstelle1 = parguments.Kostenstelle1
                    AppSettings.Kostenstelle2 = parguments.Kostenstelle2
                    AppSettings.ZahlungExportieren = parguments.ZahlungExportieren
                    AppSettings.GutschriftExportieren = parguments.GutschriftExportieren

                    AppSettings.MitBelegen = parguments.MitBelegen
                    AppSettings.Festschreibung = parguments.Festschreibung
                    AppSettings.AdressArt = parguments.AdressArt
                    AppSettings.BuchungstypUebergabe = parguments.BuchungstypUebergabe


            End Select

            ' Tables other than the two cases above leave AdressArt as AppSettings already held
            ' it, so this check can depend on a value set by an earlier run.
            If UCase(AppSettings.AdressArt).Equals("LIEFERANT") Then
                AppSettings.GegenkontoStattLieferantenNr = parguments.GegenkontoStattLieferantenNr
            End If

            AppSettings.DataAccess = New DataAccess
            With AppSettings.DataAccess
                .FirmenNr = parguments.FirmenNr
                .DBType = DataAccess.EnumDBType.Undefined
                ' ToLower makes the match case-insensitive, so "SQL" and "Jet" are both accepted.
                ' Any other text stays Undefined and throws below.
                Select Case parguments.DBType.ToLower
                    Case "sql" : .DBType = DataAccess.EnumDBType.SQL
                    Case "jet" : .DBType = DataAccess.EnumDBType.JET
                End Select
                If .DBType = DataAccess.EnumDBType.Undefined Then
                    Throw New ArgumentException("Datenbanktyp " & parguments.DBType.ToLower & " nicht erkannt!")
                End If
                .DatabasePath = parguments.VelvelorDataDir
                If String.IsNullOrEmpty(.DatabasePath) Then
                    Throw New ArgumentException("VelvelorDatadir nicht korrekt gefüllt!")
                End If
                ' Server credentials are copied only for SQL. For JET they are not assigned here,
                ' yet they are still passed to the document-management Init below.
                If .DBType = DataAccess.EnumDBType.SQL Then
                    .Server = parguments.SQLServer
                    .User = parguments.SQLUser
                    .Password = parguments.SQLPassword
                End If
            End With

            Dim DokuMan As Dokumentenmanagement.API.IDokumentenmanagement
            DokuMan = Dokumentenmanagement.API.DokumentenmanagementFactory.Create()
            DokuMan.Init(
                AppSettings.DataAccess.Server, AppSettings.DataAccess.User, AppSettings.DataAccess.Password,
                AppSettings.WDUserDisplayName, AppSettings.UserNr, "AlvaRia")
            ' Init reports failure through LastError rather than by throwing. A non-empty value is
            ' therefore turned into an exception, which the Catch stores in result.
            If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                Throw New Exception("Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden." & DokuMan.LastError)
            End If

            ' AppSettings.DokuMan is replaced only after Init has succeeded.
            AppSettings.DokuMan = DokuMan

            Return result
        Catch ex As Exception
            result.Error = ex
            Return result
        End Try

    End Function

    Public Function TabelleErzeugen() As ITabelle

        Logging.Logger.WriteEntry("Programm-Start.", TraceEventType.Verbose, "")

        ' Progress is set to step 2 of 10, and the callers' later increments and assignments build
        ' on this value.
        Progress.CurrentStep = 2
        ' The AppSettings values are passed positionally. Some of them, such as the account-swap
        ' flags and LetztesExportDatum, are not assigned by SetAppSettings and keep whatever
        ' AppSettings already holds.
        Dim cTabellenFabrik = New Classes.TabellenFabrik(AppSettings.DataAccess, AppSettings.KundenNrNachSachkonto, AppSettings.KundenNrVon, AppSettings.KundenNrBis, AppSettings.Datum_von, AppSettings.Datum_bis, AppSettings.BezeichnungBuchungsstapel, AppSettings.Kostenstelle1, AppSettings.Kostenstelle2, AppSettings.Buchungstext, AppSettings.ZahlungExportieren, AppSettings.GutschriftExportieren, AppSettings.ZahlungKontoGegenkontoTauschen, AppSettings.RechGutschriftKontoGegenkontoTauschen, AppSettings.BeiSchlussRechnungNurRestbetrag, AppSettings.GegenkontoStattLieferantenNr, AppSettings.StandardBankkonto, AppSettings.KundenNrSachkontoAuffuellen, AppSettings.BuchungstypUebergabe, AppSettings.NurGeänderteAdressenAusgeben, AppSettings.LetztesExportDatum, AppSettings.MitBelegen, AppSettings.Festschreibung)
        ' The factory picks the concrete table from the table name and the address type.
        Return cTabellenFabrik.TabelleErstellen(AppSettings.Tabelle, AppSettings.AdressArt)
    End Function

    Public Function ExecuteExport() As AlvaRiaResult
        Progress.StepsCount = 10
        Progress.CurrentStep = 1
        Progress.ProgressMsg1 = "Export gestartet"

        Dim lresult As New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.Info)
        Try
            Dim TABELLE = TabelleErzeugen()

            ' TabelleErzeugen has already set the step to 2, so this gives 4, then 7 after reading
            ' and 9 after writing, out of 10.
            Progress.CurrentStep += 2
            Progress.ProgressMsg1 = "Lese aus Datenbank"
            ' On success this is the result returned; the later file write and message box do not
            ' change it.
            lresult = TABELLE.AusDBLesen()

            Progress.CurrentStep += 3
            Progress.ProgressMsg1 = "Schreibe in Datei"
            TABELLE.InDateiSchreiben(AppSettings.DateiPfad)

            Progress.CurrentStep += 2
            Progress.ProgressMsg1 = "Exportieren abgeschlossen"
            MessageBox.Show(String.Concat(Path.GetFileName(AppSettings.DateiPfad), " erfolgreich exportiert!"), "Exportieren abgeschlossen", MessageBoxButton.OK, MessageBoxImage.Information)

        Catch ex As ArgumentException
            ' An ArgumentException is reported as a Warning and any other exception as Exception.
            ' Either way, the remaining steps, including the file write and success message, are
            ' skipped.
            Return New AlvaRiaResult(ex, AlvaRiaResult.enumTypeOfError.Warning)
        Catch ex As Exception
            Return New AlvaRiaResult(ex, AlvaRiaResult.enumTypeOfError.Exception)
        End Try
        Return lresult
    End Function

    Public Function ExecuteImport() As AlvaRiaResult
        Progress.StepsCount = 10
        Progress.CurrentStep = 1
        Progress.ProgressMsg1 = "Import gestartet"

        Try
            Dim TABELLE = TabelleErzeugen()

            Progress.CurrentStep = 4

            Progress.CurrentStep = 5
            Progress.ProgressMsg1 = "Lese aus Datei"
            ' An empty list marks the first phase: the file is read into BuchungenImport and the
            ' call returns so the user can choose. A non-empty list marks the second phase, which
            ' writes those records to the database.
            If BuchungenImport.Count = 0 Then
                BuchungenImport = TABELLE.AusDateiLesen(AppSettings.DateiPfad)
                Progress.ProgressMsg1 = "Warte auf Benutzerauswahl"
            Else
                Progress.CurrentStep = 8
                Progress.ProgressMsg1 = "Schreibe in Datenbank"
                TABELLE.InDBSchreiben(BuchungenImport)

                ' Progress is set to the full step count, for example 10 of 10, once the database
                ' write has succeeded.
                Progress.CurrentStep = Progress.StepsCount
                Progress.ProgressMsg1 = "Importieren abgeschlossen"


                ' Clearing the list resets the two-phase cycle, so the next call reads the file
                ' again.
                BuchungenImport.Clear()
            End If
            Return New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.Info)
        Catch ex As ArgumentException
            ' After a failure in either phase, step 0 and the emptied list reset both the progress
            ' and the pending records.
            Progress.CurrentStep = 0
            BuchungenImport.Clear()
            Return New AlvaRiaResult(ex, AlvaRiaResult.enumTypeOfError.Warning)
        Catch ex As Exception
            Progress.CurrentStep = 0
            BuchungenImport.Clear()
            Return New AlvaRiaResult(ex, AlvaRiaResult.enumTypeOfError.Exception)
        End Try

    End Function

#End Region
End Module
