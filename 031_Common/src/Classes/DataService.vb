' Static helpers that read and write DMS-related data through a caller-supplied DataAccess object:
' picture notes, lists of address and order numbers, activity and call lists, the import history
' setting, and archive GUIDs on bookings and invoices. Most methods build a fresh repository per
' call and report failure through a ByRef message string, returning an empty list, Nothing or
' False instead of throwing. The import history is one text setting: reading parses it with
' ImportHistorienTextProcessor, and inserting parses, appends, regenerates the text and writes it
' back through SetDmsImportHistorie. The GUID methods narrow each repository Update to the
' ArchivDMSGUID property through PropertiesFilter.
Namespace Classes
Public Class DataService

    ''' <summary>
    ''' Looks up the note of a picture file for an order or an address. The first letter of the
    ''' number picks the database and the rest is the key. For example "R1234" gives database
    ''' Repara, column RepNr, key "1234", and "K100" gives SKunde, Kundennr, "100". An unknown
    ''' prefix, or no number at all, leaves strTbl empty and returns an empty string. An exception
    ''' returns Nothing with the message set, so callers can tell a failure from "no note".
    ''' </summary>
    Public Shared Function GetBildNotiz(pDA As Common.VB.Classes.DataAccess, ByVal pstrFilePath As String, pstrPrjRepNr As String, pstrKundenNr As String, ByRef prefstrErrorText As String) As String
        prefstrErrorText = ""

        Try
            Dim strTbl As String = String.Empty
            Dim strKeyCapt As String = String.Empty
            Dim strKeyVal As String = String.Empty
            ' Select Case True takes the first case that holds, so an order number wins over a
            ' customer number when both are given.
            Select Case True
                Case Not String.IsNullOrEmpty(pstrPrjRepNr)
                    Select Case Left(pstrPrjRepNr, 1)
                        Case "P"
                            strTbl = "Projek"
                            strKeyCapt = "PrjNr"
                        Case "R"
                            strTbl = "Repara"
                            strKeyCapt = "RepNr"
                    End Select
                    ' Mid is 1-based, so starting at 2 strips the one-letter prefix.
                    strKeyVal = Mid(pstrPrjRepNr, 2)
                Case Not String.IsNullOrEmpty(pstrKundenNr)
                    Select Case Left(pstrKundenNr, 1)
                        Case "K"
                            strTbl = "SKunde"
                        Case "L"
                            strTbl = "SLiefe"
                        Case "A"
                            strTbl = "SArchi"
                        Case "I"
                            strTbl = "SInter"
                        Case "S"
                            strTbl = "SAdres"
                    End Select
                    strKeyCapt = "Kundennr"
                    strKeyVal = Mid(pstrKundenNr, 2)
            End Select

            If Not String.IsNullOrEmpty(strTbl) Then

                ' The key column name is used both as the column and as the parameter name, and it
                ' only ever comes from the fixed values above.
                Dim strSQL As String = String.Format("select top(1) Notizen from {0} where {1}=@{1} and Dateiname like @Dateiname",
                                                     pDA.GetTableName(strTbl, "Bilder"),
                                                     strKeyCapt)
                Dim dct As New Dictionary(Of String, Object)
                dct.Add(strKeyCapt, strKeyVal)
                ' Drops the first character of the path and matches any stored file name that ends
                ' with the rest. For example "X:\a.jpg" becomes "%:\a.jpg".
                dct.Add("Dateiname", "%" & Mid(pstrFilePath, 2))
                Return Common.VB.Classes.DataAccess.CStr(pDA.DBScalar(strTbl, strSQL, dct))
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            prefstrErrorText = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try
    End Function

    Public Shared Function GetBuchungLieferantByDokument(pstrDokument As String, pDA As Common.VB.Classes.DataAccess, ByRef preferrMsg As String) As Classes.Data.Entities.BuchungenLieferanten

        Dim blRepo As New Data.Repositories.BuchungenLieferantenRepository(pDA)

        Return blRepo.GetByDokument(pstrDokument, preferrMsg)

    End Function
    ''' <summary>
    ''' Reads the global "DmsImportHistorie" setting, with an empty user ID, from the
    ''' "XWinArchivDMSGlobal" settings. When the repository reports an error, Nothing is returned
    ''' and the message stays set. Every other caller in this class checks the message before using
    ''' the result.
    ''' </summary>
    Private Shared Function GetDmsImportHistorie(pDA As Common.VB.Classes.DataAccess,
                                                 ByRef preferrMsg As String) As Common.VB.Data.Entities.Einstellung


        Dim sRepo As New Common.VB.Data.Repositories.EinstellungRepository(pDA, "XWinArchivDMSGlobal")
        Dim sEinstellung As Common.VB.Data.Entities.Einstellung

        sEinstellung = sRepo.GetByEinstellungUserID("DmsImportHistorie", "", preferrMsg)
        If Not String.IsNullOrEmpty(preferrMsg) Then
            Return Nothing
        End If

        Return sEinstellung

    End Function

    ''' <summary>
    ''' Returns the parsed import history entries. If the setting cannot be read, it returns an
    ''' empty list and leaves the message set.
    ''' </summary>
    Public Shared Function GetImportHistorienEintraege(pDA As Common.VB.Classes.DataAccess,
                                                       ByRef preferrMsg As String) As List(Of ImportHistorienEintrag)


        Dim oTextProcessor As New ImportHistorienTextProcessor
        Dim sEinstellung As Common.VB.Data.Entities.Einstellung
        Dim sImportHistorie As String

        sEinstellung = GetDmsImportHistorie(pDA, preferrMsg)
        If Not String.IsNullOrEmpty(preferrMsg) Then
            Return New List(Of ImportHistorienEintrag)
        End If

        ' The null-conditional hands Nothing to the parser when no setting exists, instead of
        ' throwing.
        sImportHistorie = sEinstellung?.Wert

        oTextProcessor.TextEinlesen(sImportHistorie)
        Return oTextProcessor.Einträge

    End Function

    ''' <summary>
    ''' Collects every address number from six address databases, each prefixed with its type. For
    ''' example "K" and "100" give "K100". Employees use the two-letter prefix "MA" and read
    ''' SMitarb_Stammdaten.Nummer. A single failing query discards everything and returns an empty
    ''' list with the message set.
    ''' </summary>
    Public Shared Function GetListAdressNummern(pDA As Common.VB.Classes.DataAccess, ByRef preferrMsg As String) As List(Of String)
        preferrMsg = ""
        Try
            Dim oATyps As New List(Of Dictionary(Of String, String)) From {
                New Dictionary(Of String, String)() From {{"AdressArt", "K"}, {"DbName", "SKunde"}, {"TblName", "Adressen"}, {"ColName", "KundenNr"}},
                New Dictionary(Of String, String)() From {{"AdressArt", "L"}, {"DbName", "SLiefe"}, {"TblName", "Adressen"}, {"ColName", "KundenNr"}},
                New Dictionary(Of String, String)() From {{"AdressArt", "A"}, {"DbName", "SArchi"}, {"TblName", "Adressen"}, {"ColName", "KundenNr"}},
                New Dictionary(Of String, String)() From {{"AdressArt", "I"}, {"DbName", "SInter"}, {"TblName", "Adressen"}, {"ColName", "KundenNr"}},
                New Dictionary(Of String, String)() From {{"AdressArt", "S"}, {"DbName", "SAdres"}, {"TblName", "Adressen"}, {"ColName", "KundenNr"}},
                New Dictionary(Of String, String)() From {{"AdressArt", "MA"}, {"DbName", "SMitarb"}, {"TblName", "Stammdaten"}, {"ColName", "Nummer"}}
            }

            Dim lstrRet As New List(Of String)

            For Each dct As Dictionary(Of String, String) In oATyps
                ' The table name is joined as DbName_TblName, for example "SKunde_Adressen",
                ' rather than resolved through GetTableName.
                Dim ds = pDA.DBSelectDS(dct("DbName"), "select " & dct("ColName") & " from " & dct("DbName") & "_" & dct("TblName"), Nothing)
                For Each row As DataRow In ds.Tables(0).Rows
                    lstrRet.Add(dct("AdressArt") & Common.VB.Classes.DataAccess.CStr(row(dct("ColName"))))
                Next
            Next
            Return lstrRet
        Catch ex As Exception
            preferrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of String)
        End Try
    End Function

    Public Shared Function GetListAnrufliste(pDA As Common.VB.Classes.DataAccess, pstrKundenNr As String, pstrKundenArt As String, pdatUebernahmeAb As Date?, pdatUebernahmeBis As Date?, ByRef preferrMsg As String) As List(Of Common.VB.Data.Entities.Anrufliste)
        Dim aRepo As New Common.VB.Data.Repositories.AnruflisteRepository(pDA)
        Return aRepo.GetListByKundenNrDatum(pstrKundenNr, pstrKundenArt, pdatUebernahmeAb, pdatUebernahmeBis, preferrMsg, 0)
    End Function

    ''' <summary>
    ''' Same pattern as GetListAdressNummern for orders. Projects come from Projek_Vormaske as "P"
    ''' plus PrjNr, and repairs come from Repara_Vormaske as "R" plus RepNr.
    ''' </summary>
    Public Shared Function GetListAuftragsNummern(pDA As Common.VB.Classes.DataAccess, ByRef preferrMsg As String) As List(Of String)
        preferrMsg = ""
        Try
            Dim oATyps As New List(Of Dictionary(Of String, String)) From {
                New Dictionary(Of String, String)() From {{"AuftragsArt", "P"}, {"DbName", "Projek"}, {"TblName", "Vormaske"}, {"ColName", "PrjNr"}},
                New Dictionary(Of String, String)() From {{"AuftragsArt", "R"}, {"DbName", "Repara"}, {"TblName", "Vormaske"}, {"ColName", "RepNr"}}
            }

            Dim lstrRet As New List(Of String)

            For Each dct As Dictionary(Of String, String) In oATyps
                Dim ds = pDA.DBSelectDS(dct("DbName"), "select " & dct("ColName") & " from " & dct("DbName") & "_" & dct("TblName"), Nothing)
                For Each row As DataRow In ds.Tables(0).Rows
                    lstrRet.Add(dct("AuftragsArt") & Common.VB.Classes.DataAccess.CStr(row(dct("ColName"))))
                Next
            Next
            Return lstrRet
        Catch ex As Exception
            preferrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of String)
        End Try
    End Function

    Public Shared Function GetListTatTaetigkeiten(pDA As Common.VB.Classes.DataAccess, ByRef preferrMsg As String) As List(Of Common.VB.Data.Entities.Tätigkeiten)
        Dim oRepo As New Common.VB.Data.Repositories.TatTätigkeitenRepository(pDA)
        Return oRepo.GetList(preferrMsg)
    End Function

    ''' <summary>
    ''' The address number and type are passed first and the date range after them, matching the
    ''' repository's order.
    ''' </summary>
    Public Shared Function GetListTatTaetigkeitenByKundenNr(pstrAdressNr As String, pstrAdressArt As String, pDA As Common.VB.Classes.DataAccess, pdatUebernahmeAb As Date?, pdatUebernahmeBis As Date?, ByRef preferrMsg As String) As List(Of Common.VB.Data.Entities.Tätigkeiten)
        Dim oRepo As New Common.VB.Data.Repositories.TatTätigkeitenRepository(pDA)
        Return oRepo.GetListByKundenNrAndDatum(pstrAdressNr, pstrAdressArt, pdatUebernahmeAb, pdatUebernahmeBis, preferrMsg)
    End Function

    Public Shared Function GetListTatTaetigkeitenByKundenNrAndPrjRepNr(pstrKundenNr As String, pstrKundenArt As String, pstrPrjRepNr As String, pbolReparatur As Boolean, pDA As Common.VB.Classes.DataAccess, pdatUebernahmeAb As Date?, pdatUebernahmeBis As Date?, ByRef prefstrErrMsg As String) As List(Of Common.VB.Data.Entities.Tätigkeiten)
        Dim oRepo As New Common.VB.Data.Repositories.TatTätigkeitenRepository(pDA)
        Return oRepo.GetListByKundenNrAndPrjRepNrAndDatum(pstrKundenNr, pstrKundenArt, pstrPrjRepNr, pbolReparatur, pdatUebernahmeAb, pdatUebernahmeBis, prefstrErrMsg)
    End Function

    ''' <summary>
    ''' The category is taken before the dates here but handed to the repository after them.
    ''' </summary>
    Public Shared Function GetListTatTaetigkeitenByKundenNrKategorie(pstrAdressNr As String, pstrAdressArt As String, pstrKategorie As String, pDA As Common.VB.Classes.DataAccess, pdatUebernahmeAb As Date?, pdatUebernahmeBis As Date?, ByRef preferrMsg As String) As List(Of Common.VB.Data.Entities.Tätigkeiten)
        Dim oRepo As New Common.VB.Data.Repositories.TatTätigkeitenRepository(pDA)
        Return oRepo.GetListByKundenNrDatumKategorie(pstrAdressNr, pstrAdressArt, pdatUebernahmeAb, pdatUebernahmeBis, pstrKategorie, preferrMsg)
    End Function

    Public Shared Function GetListVelvelorArchivKategorien(pDA As Common.VB.Classes.DataAccess, ByRef prefstrErrMsg As String) As List(Of Data.Entities.VelvelorArchivKategorien)
        Dim oRepo As New Data.Repositories.VelvelorArchivKategorienRepository(pDA)
        Return oRepo.GetListByKategorieEigene(prefstrErrMsg)
    End Function

    Public Shared Function GetListVelvelorFirmen(pDA As Common.VB.Classes.DataAccess, ByRef prefstrErrMsg As String) As List(Of Common.VB.Data.Entities.VelvelorFirma)
        Dim oRepo As New Common.VB.Data.Repositories.VelvelorFirmaRepository(pDA)
        Return oRepo.GetList(prefstrErrMsg)
    End Function

    ''' <summary>
    ''' Returns the search term of a repair (when pbolReparatur is set) or of a project. It returns
    ''' an empty string when no row matches. There is no message parameter, so database exceptions
    ''' reach the caller.
    ''' </summary>
    Public Shared Function GetPrjRepSuchbegriff(pbolReparatur As Boolean, pstrPrjRepNr As String, pDA As Common.VB.Classes.DataAccess) As String

        Dim strSQL As String = ""
        Dim dct As New Dictionary(Of String, Object)
        Dim ds As DataSet

        ' The two single-line Ifs are mutually exclusive, so exactly one query runs and ds is
        ' always assigned before it is read.
        If pbolReparatur Then strSQL = "select RepSuchbegriff from " & pDA.GetTableName("Repara", "Vormaske") & " where RepNr=@RepNr" : dct.Add("RepNr", pstrPrjRepNr) : ds = pDA.DBSelectDS("Repara", strSQL, dct)
        If Not pbolReparatur Then strSQL = "select PrjSuchbegriff from " & pDA.GetTableName("Projek", "Vormaske") & " where PrjNr=@PrjNr" : dct.Add("PrjNr", pstrPrjRepNr) : ds = pDA.DBSelectDS("Projek", strSQL, dct)

        ' Only the first row is used. A DBNull value turns into an empty string through ToString.
        If ds.Tables(0).Rows.Count > 0 Then
            If pbolReparatur Then
                Return ds.Tables(0).Rows(0)("RepSuchbegriff").ToString
            Else
                Return ds.Tables(0).Rows(0)("PrjSuchbegriff").ToString
            End If
        Else
            Return String.Empty
        End If

    End Function

    Public Shared Function GetVelvelorBenutzerByNr(pBenutzerNr As Integer, pDA As Common.VB.Classes.DataAccess, ByRef preferrMsg As String) As Common.VB.Data.Entities.VelvelorPasswd

        Dim oRepo As New Common.VB.Data.Repositories.VelvelorPasswdRepository(pDA)
        Return oRepo.GetByNummer(pBenutzerNr, preferrMsg)

    End Function

    ''' <summary>
    ''' Read-modify-write of the history text. A read error returns False before anything changes.
    ''' SetDmsImportHistorie reads the setting again to find the record to update.
    ''' </summary>
    Public Shared Function InsertImportHistorienEintrag(pDA As Common.VB.Classes.DataAccess,
                                                        pEintrag As ImportHistorienEintrag,
                                                        ByRef preferrMsg As String) As Boolean

        Dim oTextProcessor As New ImportHistorienTextProcessor
        Dim sEinstellung As Common.VB.Data.Entities.Einstellung
        Dim sImportHistorie As String

        sEinstellung = GetDmsImportHistorie(pDA, preferrMsg)
        If Not String.IsNullOrEmpty(preferrMsg) Then
            Return False
        End If

        sImportHistorie = sEinstellung?.Wert

        oTextProcessor.TextEinlesen(sImportHistorie)
        oTextProcessor.EintragHinzufügen(pEintrag)

        ' Serialises all parsed entries, including the new one, back into the single stored text.
        sImportHistorie = oTextProcessor.TextErzeugen()
        SetDmsImportHistorie(pDA, sImportHistorie, preferrMsg)
        Return String.IsNullOrEmpty(preferrMsg)

    End Function

    ''' <summary>
    ''' Stores the history text in the global setting. It creates the entity when none exists and
    ''' stamps who changed it and when.
    ''' </summary>
    Private Shared Function SetDmsImportHistorie(pDA As Common.VB.Classes.DataAccess,
                                                 pstrDmsImportHistorie As String,
                                                 ByRef preferrMsg As String) As Boolean


        Dim sRepo As Common.VB.Data.Repositories.EinstellungRepository
        Dim sEinstellung As Common.VB.Data.Entities.Einstellung

        sEinstellung = GetDmsImportHistorie(pDA, preferrMsg)
        If Not String.IsNullOrEmpty(preferrMsg) Then
            Return False
        End If


        ' Falls back to a new entity when no setting was found, so the properties below can be set
        ' either way.
        sEinstellung = If(sEinstellung, New Common.VB.Data.Entities.Einstellung)
        sEinstellung.Einstellung = "DmsImportHistorie"
        sEinstellung.Wert = pstrDmsImportHistorie
        sEinstellung.UserID = ""
        sEinstellung.GeändertWer = $"{System.Environment.MachineName}\{System.Environment.UserName}"
        sEinstellung.GeändertWann = Date.Now

        sRepo = New Common.VB.Data.Repositories.EinstellungRepository(pDA, "XWinArchivDMSGlobal")
        ' A RecordNr of 0 is treated as not yet stored and inserted; any other value is updated.
        If sEinstellung.RecordNr = 0 Then
            sRepo.Insert(sEinstellung, preferrMsg)
        Else
            sRepo.Update(sEinstellung, preferrMsg)
        End If
        Return String.IsNullOrEmpty(preferrMsg)

    End Function


#Region "GUID"

    ''' <summary>
    ''' Writes the GUID into the given booking and persists only that column. The entity keeps the
    ''' new GUID even if the update fails.
    ''' </summary>
    Public Shared Function SetGUIDInBuchungLieferanten(poBuchungLieferant As Classes.Data.Entities.BuchungenLieferanten, pstrGUID As String, pDA As Common.VB.Classes.DataAccess, ByRef preferrMsg As String) As Boolean

        Dim blRepo As New Data.Repositories.BuchungenLieferantenRepository(pDA)

        ' Clearing and re-adding limits the Update to ArchivDMSGUID, so the entity's other values
        ' are not written.
        blRepo.PropertiesFilter.Clear()
        blRepo.PropertiesFilter.Add("ArchivDMSGUID")
        poBuchungLieferant.ArchivDMSGUID = pstrGUID

        ' The message is reset first, so any text the caller passed in is not mistaken for an
        ' update error.
        preferrMsg = ""
        blRepo.Update(poBuchungLieferant, preferrMsg)
        If Not String.IsNullOrEmpty(preferrMsg) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Stamps the GUID on every customer booking that matches the address, invoice number, invoice
    ''' type and order number. No match returns False with an empty message. Each update's error is
    ''' appended and the loop continues, so some rows may be updated while the result is still
    ''' False.
    ''' </summary>
    Public Shared Function SetGUIDInOPBuchungenKunden(pstrGUID As String, pstrAdressNr As String, pstrRepPrjNr As String, pstrRechNr As String, pstrRechnungsArt As String, pDA As Common.VB.Classes.DataAccess, ByRef preferrMsg As String) As Boolean

        Dim buchRepo As New Data.Repositories.BuchungenKundenRepository(pDA)
        Dim oBuchungen As List(Of Data.Entities.BuchungenKunden) = buchRepo.GetListByKundeRechNrRepPrjNr(pstrAdressNr, pstrRechNr, pstrRechnungsArt, pstrRepPrjNr, preferrMsg)

        If Not String.IsNullOrEmpty(preferrMsg) Then
            Return False
        End If

        If IsNothing(oBuchungen) OrElse oBuchungen.Count = 0 Then
            Return False
        End If

        For Each oBuchung In oBuchungen

            ' The filter is set again on each pass because the same repository instance is reused
            ' for every booking.
            buchRepo.PropertiesFilter.Clear()
            buchRepo.PropertiesFilter.Add("ArchivDMSGUID")
            oBuchung.ArchivDMSGUID = pstrGUID

            Dim strErr = ""
            buchRepo.Update(oBuchung, strErr)

            If Not String.IsNullOrEmpty(strErr) Then preferrMsg &= strErr

        Next

        If Not String.IsNullOrEmpty(preferrMsg) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Same pattern as SetGUIDInOPBuchungenKunden for issued invoices. The address key joins type
    ''' and number, for example "K" and "100" give "K100".
    ''' </summary>
    Public Shared Function SetGUIDInRechaus(pstrGUID As String, pstrAdressNr As String, pstrAdressArt As String, pstrRepPrjNr As String, pbolRepPrj As Boolean, pstrRechNr As String, pstrRechnungsArt As String, pDA As Common.VB.Classes.DataAccess, ByRef preferrMsg As String) As Boolean

        Dim rRepo = New Data.Repositories.RechausRechnungenRepository(pDA)

        Dim oRechaus As List(Of Data.Entities.RechausRechnungen) = rRepo.GetListByRange(pstrAdressArt & pstrAdressNr, pstrRepPrjNr, pbolRepPrj, pstrRechNr, pstrRechnungsArt, preferrMsg)

        If Not String.IsNullOrEmpty(preferrMsg) Then
            Return False
        End If

        ' An empty match returns False without a message, just like a failed update apart from the
        ' message text.
        If IsNothing(oRechaus) OrElse oRechaus.Count = 0 Then
            Return False
        End If

        For Each oRec In oRechaus

            rRepo.PropertiesFilter.Clear()
            rRepo.PropertiesFilter.Add("ArchivDMSGUID")
            oRec.ArchivDMSGUID = pstrGUID

            Dim strErr = ""
            ' A separate message per row lets the loop go on after a failure while still
            ' collecting every error in preferrMsg.
            rRepo.Update(oRec, strErr)

            If Not String.IsNullOrEmpty(strErr) Then preferrMsg &= strErr

        Next

        If Not String.IsNullOrEmpty(preferrMsg) Then
            Return False
        End If

        Return True

    End Function

#End Region

End Class
End Namespace
