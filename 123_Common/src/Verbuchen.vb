' Books supplier invoices and their post-calculation entries. Execute archives the invoice file in
' the document management service, then inserts or updates the booking row keyed by BuchungsNr,
' optionally asking the user first about a duplicate. ExecuteArchivHinzufuegen archives a file
' without writing a booking and returns its GUID. ExecuteNachkalkMaterialwerte and
' ExecuteNachkalkFremdleistung take such a GUID, write material and external-service rows linked
' by OPLieferantenBuchungsNr, and file the document under each row's project. Most failures are
' not thrown but written to LastError or LastInfo, which the caller has to read after each call. A
' failing document add is the exception: it throws.
Imports Dokumentenmanagement.API
Imports System.Windows

Public Class Verbuchen

    Private _BuchungLieferant As Entities.BuchungenLieferanten
    ''' <summary>
    ''' Execute sets LastError on every run, to an empty string when nothing went wrong. The other
    ''' methods write it only on failure, so a value from an earlier call can still be there.
    ''' </summary>
    Private _LastError As String = ""
    Private _LastInfo As String = ""


    Private ReadOnly _DataAccess As Common.VB.Classes.DataAccess
    Private ReadOnly _DokuMan As IDokumentenmanagement


    Friend Sub New(pDataAccess As Common.VB.Classes.DataAccess, pDokuMan As IDokumentenmanagement)
        Me._DataAccess = pDataAccess

        Me._DokuMan = pDokuMan
    End Sub


    Public Property BuchungLieferant As Entities.BuchungenLieferanten
        Get
            Return Me._BuchungLieferant
        End Get
        Set(value As Entities.BuchungenLieferanten)
            Me._BuchungLieferant = value
        End Set
    End Property
    Public Property LastError As String
        Get
            Return Me._LastError
        End Get
        Set(value As String)
            Me._LastError = value
        End Set
    End Property
    Public Property LastInfo As String
        Get
            Return Me._LastInfo
        End Get
        Set(value As String)
            Me._LastInfo = value
        End Set
    End Property


    ''' <summary>
    ''' Deletes the rows for this booking number from both the Materialwerte and the Fremdleistung
    ''' tables, using one parameter dictionary for both statements. Because both tables are cleared,
    ''' a later non-update call of either Execute method for the same booking removes rows an
    ''' earlier call of the other method wrote.
    ''' </summary>
    Private Sub ClearNachkalkulation(pintBuchungsNr As Integer)
        Dim strSQL As String
        strSQL = "DELETE FROM "
        strSQL += Me._DataAccess.GetTableName("Nachka", "Materialwerte")
        strSQL += " WHERE OPLieferantenBuchungsNr = @OPLieferantenBuchungsNr"
        Dim strSQL2 As String
        strSQL2 = "DELETE FROM "
        strSQL2 += Me._DataAccess.GetTableName("Nachka", "Fremdleistung")
        strSQL2 += " WHERE OPLieferantenBuchungsNr = @OPLieferantenBuchungsNr"
        Dim dict As New Generic.Dictionary(Of String, Object)
        dict.Add("OPLieferantenBuchungsNr", pintBuchungsNr)
        Me._DataAccess.DBSelectDS("Nachka", strSQL, dict)
        Me._DataAccess.DBSelectDS("Nachka", strSQL2, dict)
    End Sub

    ''' <summary>
    ''' Loads the project by number. If HNr is "M", it records in LastInfo that no customer or
    ''' prospect is attached. If HNr starts with "K" or "I", it files the document under that letter
    ''' plus KundenNr and "P" plus the project number. For example, HNr "K1", KundenNr "100" and
    ''' project "55" file under "K100" and "P55". Any other HNr files nothing. Errors reach the
    ''' caller only through LastError.
    ''' </summary>
    Private Sub SendToDMS(pstrPrjNr As String, pstrDMSGuid As String, prefstrErrMsg As String)
        Dim pprjRepo As New Common.VB.Data.Repositories.PrjVormaskeRepository(Me._DataAccess)
        Dim pPrjVormaske As Common.VB.Data.Entities.PrjVormaske
        pPrjVormaske = pprjRepo.GetByPrjNr(pstrPrjNr, prefstrErrMsg)
        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
            Me.LastError = prefstrErrMsg
            Return
        End If

        If Not String.Equals("M", pPrjVormaske.HNr) Then
            If pPrjVormaske.HNr.StartsWith("K") Then
                Me._DokuMan.DokumentAblegen(pstrDMSGuid, Me._DataAccess.FirmenNr, "K" + pPrjVormaske.KundenNr, "P" + pstrPrjNr, "I65", "")
            End If
            If pPrjVormaske.HNr.StartsWith("I") Then
                Me._DokuMan.DokumentAblegen(pstrDMSGuid, Me._DataAccess.FirmenNr, "I" + pPrjVormaske.KundenNr, "P" + pstrPrjNr, "I65", "")
            End If
            ' The document service reports failure through its own LastError, so it is checked
            ' after the filing calls and copied over.
            If Not String.IsNullOrEmpty(Me._DokuMan.LastError) Then
                Me.LastError = Me._DokuMan.LastError
                Return
            End If
        Else
            Me.LastInfo = "Dem Projekt " + pPrjVormaske.PrjRepNr + "(" + pstrPrjNr + ") wurde kein Kunde oder Interessent hinzugefügt. Das Dokument konnte deswegen nicht bei einem Kunden oder Interessenten im WinArchivDMS abgelegt werden. "
        End If

    End Sub

    ''' <summary>
    ''' In insert mode it first clears the existing post-calculation rows for the booking number of
    ''' the first item, which assumes every item belongs to that booking. A booking number of 0
    ''' skips the clearing. In update mode each item is matched to an existing row by project,
    ''' subcontractor and invoice number. Processing stops at the first error, and items written
    ''' before it stay saved.
    ''' </summary>
    Public Sub ExecuteNachkalkFremdleistung(pbuchungFremd As List(Of Entities.Fremdleistung), pstrDMSGUID As String, Optional pUpdateExistingData As Boolean = False)
        Dim strErrMsg As String = ""
        ' Clearing happens only when the list has items and this is not an update run, so an
        ' update keeps rows that were not sent again.
        If pbuchungFremd.Count > 0 And Not pUpdateExistingData = True Then
            If pbuchungFremd.First.OPLieferantenBuchungsNr <> 0 Then
                Me.ClearNachkalkulation(pbuchungFremd.First.OPLieferantenBuchungsNr)
            End If
        End If
        For Each item In pbuchungFremd
            Dim oRepository As New Repositories.FremdleistungRepository(Me._DataAccess)
            If pUpdateExistingData = True Then
                Dim pstrWhere As String = "where [PrjNr] = @PrjNr And [Subunternehmer] = @Subunternehmer And [RechnungNr] = @RechnungNr"
                Dim pdct As New Generic.Dictionary(Of String, Object)
                pdct.Add("PrjNr", item.PrjNr)
                pdct.Add("Subunternehmer", item.Subunternehmer)
                pdct.Add("RechnungNr", item.RechnungNr)
                Dim plstFremd As List(Of Entities.Fremdleistung) = oRepository.GetList(pstrWhere, pdct, strErrMsg)
                ' Taking the RecordNr of the first match makes Update overwrite that row. With no
                ' match, the item's own RecordNr is used as it stands.
                If plstFremd.Count > 0 Then
                    item.RecordNr = plstFremd.First.RecordNr
                End If
                oRepository.Update(item, strErrMsg)
            Else
                oRepository.Insert(item, strErrMsg)
            End If
            ' strErrMsg is shared by every iteration and is checked after each write, so the error
            ' of one item ends the loop.
            If strErrMsg.Length > 0 Then
                Me.LastError = strErrMsg
                Return
            End If
            ' The document is filed once per item, so three items for the same project file the
            ' same GUID three times.
            If String.IsNullOrEmpty(pstrDMSGUID) = False Then
                Me.SendToDMS(item.PrjNr, pstrDMSGUID, strErrMsg)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works the same way as the Fremdleistung variant, but in update mode it matches an existing
    ''' row by project number and by Langtext using LIKE. Wildcard characters such as % in Langtext
    ''' can therefore match several rows, and the first one is taken.
    ''' </summary>
    Public Sub ExecuteNachkalkMaterialwerte(pbuchungMat As List(Of Entities.Materialwerte), pstrDMSGUID As String, Optional pUpdateExistingData As Boolean = False)
        Dim strErrMsg As String = ""
        If pbuchungMat.Count > 0 And Not pUpdateExistingData = True Then
            If pbuchungMat.First.OPLieferantenBuchungsNr <> 0 Then
                Me.ClearNachkalkulation(pbuchungMat.First.OPLieferantenBuchungsNr)
            End If
        End If
        For Each item In pbuchungMat
            Dim oRepository As New Repositories.MaterialwerteRepository(Me._DataAccess)
            If pUpdateExistingData = True Then
                Dim pstrWhere As String = "where [PrjNr] = @PrjNr And [Langtext] like @Langtext"
                Dim pdct As New Generic.Dictionary(Of String, Object)
                pdct.Add("PrjNr", item.PrjNr)
                pdct.Add("Langtext", item.Langtext)
                Dim plstMat As List(Of Entities.Materialwerte) = oRepository.GetList(pstrWhere, pdct, strErrMsg)
                If plstMat.Count > 0 Then
                    item.RecordNr = plstMat.First.RecordNr
                End If
                oRepository.Update(item, strErrMsg)
            Else
                oRepository.Insert(item, strErrMsg)
            End If
            If strErrMsg.Length > 0 Then
                Me.LastError = strErrMsg
                Return
            End If
            If String.IsNullOrEmpty(pstrDMSGUID) = False Then
                Me.SendToDMS(item.PrjNr, pstrDMSGUID, strErrMsg)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unless pbolIgnoreDuplicate is set, it checks for an existing booking with the same invoice
    ''' number, supplier and booking type and asks the user in a dialog. Answering No sets LastError
    ''' and returns the booking unchanged, with nothing archived. Otherwise the file is archived,
    ''' its GUID is stored on the booking, and the booking is updated or inserted. The same object
    ''' is returned.
    ''' </summary>
    Public Function Execute(pbuchung As Entities.BuchungenLieferanten, pstrDMSBezeichnung As String, pstrDMSSuchbegriff As String, pstrAuftragKey As String, pstrDateipfad As String, Optional pbolIgnoreDuplicate As Boolean = False) As Entities.BuchungenLieferanten
        Dim strErrMsg As String = ""
        ' The booking row is always saved without a project number, whatever the caller set.
        pbuchung.ProjektNr = Nothing
        Dim rep As New Repositories.BuchungenLieferantenRepository(Me._DataAccess)
        If Not pbolIgnoreDuplicate AndAlso Me.FindRechnung(pbuchung.RechnungsNr, pbuchung.LieferantNr, pbuchung.Buchungsart) Then
            If MessageBox.Show("Duplikat gefunden mit RNr.: " + pbuchung.RechnungsNr + " und LiefNr.: " + pbuchung.LieferantNr + " und Buchungsart " + pbuchung.Buchungsart + Environment.NewLine + Environment.NewLine + "Trotzdem erneut verbuchen?", "Duplikat gefunden", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) = MessageBoxResult.No Then
                strErrMsg = "Duplikat gefunden mit RNr.: " + pbuchung.RechnungsNr + " und LiefNr.: " + pbuchung.LieferantNr + " und Buchungsart " + pbuchung.Buchungsart

                Me.LastError = strErrMsg
                Return pbuchung
            End If
        End If
        Dim pstrDMSGUID As String
        pstrDMSGUID = Me._DokuMan.DokumentHinzufuegen(Me._DataAccess.FirmenNr, pstrDateipfad, "I65", pstrDMSBezeichnung, pstrDMSSuchbegriff, "Rechnung", pstrAuftragKey, "", pbuchung.LieferantNr, "", "", "", "", "", Nothing, "", "", "", "", "")

        If Not String.IsNullOrEmpty(Me._DokuMan.LastError) Then
            ' A failed document add throws instead of using LastError, so no booking is written
            ' without an archive GUID.
            Throw New Exception(Me._DokuMan.LastError)
        End If
        pbuchung.ArchivDMSGUID = pstrDMSGUID
        ' Updates only when exactly one row has this BuchungsNr. A count of 0, or of more than
        ' one, leads to an insert.
        If Me.FindBuchungsNr(pbuchung.BuchungsNr) Then
            rep.Update(pbuchung, strErrMsg)
        Else
            rep.Insert(pbuchung, strErrMsg)
        End If

        Me.LastError = strErrMsg
        Return pbuchung
    End Function

    ''' <summary>
    ''' Does nothing when the booking does not exist. Otherwise it writes only the status and clerk
    ''' number, and puts a note in LastInfo unless exactly one row was changed.
    ''' </summary>
    Public Sub UpdateStatusSachbearbeiter(pbuchung As Entities.BuchungenLieferanten)
        Dim rep As New Repositories.BuchungenLieferantenRepository(Me._DataAccess)
        If Me.FindBuchungsNr(pbuchung.BuchungsNr) Then
            Dim strSQL As String = "UPDATE "
            strSQL += Me._DataAccess.GetTableName("OP", "BuchungenLieferanten")
            strSQL += " SET [StatusRechnung] = @Status, [BenutzerNummer] = @Sachbearbeiter WHERE [BuchungsNr] = @BuchungsNr"

            Dim dict As New Generic.Dictionary(Of String, Object)
            dict.Add("Status", pbuchung.StatusRechnung)
            dict.Add("Sachbearbeiter", pbuchung.BenutzerNummer)
            dict.Add("BuchungsNr", pbuchung.BuchungsNr)
            If Common.VB.Classes.DataAccess.CInt(Me._DataAccess.DBNonQuery("OP", strSQL, dict)) <> 1 Then
                LastInfo = "Die Buchung konnte nicht aktualisiert werden. "
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when one or more bookings share this invoice number, supplier and booking type.
    ''' Execute uses this for its duplicate prompt.
    ''' </summary>
    Public Function FindRechnung(pstrRechnungsNr As String, pstrLieferantNr As String, pstrBuchungsart As String) As Boolean
        Dim strSQL As String
        strSQL = "SELECT COUNT(*)  FROM "
        strSQL += Me._DataAccess.GetTableName("OP", "BuchungenLieferanten")
        strSQL += " WHERE [RechnungsNr] = @RechnungsNr AND [LieferantNr] = @LieferantNr AND [Buchungsart] = @Buchungsart"
        Dim dict As New Generic.Dictionary(Of String, Object)
        dict.Add("RechnungsNr", pstrRechnungsNr)
        dict.Add("LieferantNr", pstrLieferantNr)
        dict.Add("Buchungsart", pstrBuchungsart)
        If Common.VB.Classes.DataAccess.CInt(Me._DataAccess.DBScalar("OP", strSQL, dict)) >= 1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True only for a count of exactly 1, so two rows with the same number give False.
    ''' </summary>
    Public Function FindBuchungsNr(pstrBuchungsNr As Integer) As Boolean
        Dim strSQL As String
        strSQL = "SELECT COUNT(*)  FROM "
        strSQL += Me._DataAccess.GetTableName("OP", "BuchungenLieferanten")
        strSQL += " WHERE [BuchungsNr] = @BuchungsNr"
        Dim dict As New Generic.Dictionary(Of String, Object)
        dict.Add("BuchungsNr", pstrBuchungsNr)
        If Common.VB.Classes.DataAccess.CInt(Me._DataAccess.DBScalar("OP", strSQL, dict)) = 1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the repository's open bookings for this user. On error it still returns the list and
    ''' also sets LastError.
    ''' </summary>
    Public Function GetOffeneRechnungen(pintUserID As Integer) As List(Of Entities.BuchungenLieferanten)
        Dim strErrMsg As String = ""
        Dim pListLieferantenBuchungen As New List(Of Entities.BuchungenLieferanten)
        Dim oRepository As New Repositories.BuchungenLieferantenRepository(Me._DataAccess)
        pListLieferantenBuchungen = oRepository.GetListOpenOnly(pintUserID, strErrMsg)
        If strErrMsg.Length > 0 Then
            Me.LastError = strErrMsg
        End If
        Return pListLieferantenBuchungen
    End Function


    ''' <summary>
    ''' Reads all material rows linked to the booking number. On error it still returns the
    ''' repository result and also sets LastError.
    ''' </summary>
    Public Function GetNachkalkMaterialwerte(ByVal OPBuchungsNr As Integer) As List(Of Entities.Materialwerte)
        Dim strErrMsg As String = ""
        Dim oRepository As New Repositories.MaterialwerteRepository(Me._DataAccess)
        Dim pstrWhere As String = "where [OPLieferantenBuchungsNr] = @OPLieferantenBuchungsNr"
        Dim pdct As New Generic.Dictionary(Of String, Object)
        pdct.Add("OPLieferantenBuchungsNr", OPBuchungsNr)
        Dim plstMat As List(Of Entities.Materialwerte) = oRepository.GetList(pstrWhere, pdct, strErrMsg)
        If strErrMsg.Length > 0 Then
            Me.LastError = strErrMsg
        End If
        Return plstMat
    End Function

    ''' <summary>
    ''' Reads the external-service rows for the booking number. It has the same error handling as
    ''' GetNachkalkMaterialwerte.
    ''' </summary>
    Public Function GetNachkalkFremdleistungen(ByVal OPBuchungsNr As Integer) As List(Of Entities.Fremdleistung)
        Dim strErrMsg As String = ""
        Dim oRepository As New Repositories.FremdleistungRepository(Me._DataAccess)
        Dim pstrWhere As String = "where [OPLieferantenBuchungsNr] = @OPLieferantenBuchungsNr"
        Dim pdct As New Generic.Dictionary(Of String, Object)
        pdct.Add("OPLieferantenBuchungsNr", OPBuchungsNr)
        Dim plstFremd As List(Of Entities.Fremdleistung) = oRepository.GetList(pstrWhere, pdct, strErrMsg)
        If strErrMsg.Length > 0 Then
            Me.LastError = strErrMsg
        End If
        Return plstFremd
    End Function

    ''' <summary>
    ''' Makes the same archive call as Execute, without writing a booking, and returns the GUID so
    ''' it can be passed to the ExecuteNachkalk methods.
    ''' </summary>
    Public Function ExecuteArchivHinzufuegen(pstrDMSBezeichnung As String, pstrDMSSuchbegriff As String, pstrAuftragKey As String, pstrDateipfad As String, pstrLieferantNr As String) As String
        Dim pstrDMSGUID As String
        pstrDMSGUID = Me._DokuMan.DokumentHinzufuegen(Me._DataAccess.FirmenNr, pstrDateipfad, "I65", pstrDMSBezeichnung, pstrDMSSuchbegriff, "Rechnung", pstrAuftragKey, "",
                                                      pstrLieferantNr, "", "", "", "", "", Nothing, "", "", "", "", "")

        If Not String.IsNullOrEmpty(Me._DokuMan.LastError) Then
            Throw New Exception(Me._DokuMan.LastError)
        End If
        Return pstrDMSGUID
    End Function

End Class
