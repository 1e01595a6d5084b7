' Imports the mails of one project or repair from Outlook into the document management system,
' skipping mails that are already there. Start runs the steps in order and stops at the first that
' fails. It checks that Outlook is installed, reads the watched folder from the database, finds
' the project subfolder below it, and then saves each new mail as a .msg file and adds it to the
' DMS. Every failure, thrown errors included, comes back as a MailImportResult with an error code
' and is not thrown. Duplicate detection works only because MailImportiert and MailImportieren use
' the same category, file name and sent date.
Imports System.IO
Imports System.Threading.Tasks
Imports Calvario.WinMail.Contract
Imports Dokumentenmanagement.API
Imports Microsoft.Extensions.Logging
Imports Microsoft.Extensions.Logging.Abstractions
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Server side of the mail import, hosted by WinMail.Host: the mails of a project's Outlook folder (below the watched
''' folder of Archiv_MailOrdner, named "&lt;P|R&gt;&lt;Nr&gt; &lt;Suchbegriff&gt;") are put into the DMS (mail category I55) under the
''' project and address, unless a mail of the same file name and date is there already.
''' </summary>
Public Class MailImporter
    Implements IMailImporter

    ''' <summary>
    ''' This category code is used both when searching and when adding, so MailImportiert finds the
    ''' mails this class imported itself.
    ''' </summary>
    Private Const MailKategorieID As String = "I55"

    Private ReadOnly _DbConnection As DbConnection
    Private ReadOnly _Logger As ILogger
    Private ReadOnly _Dms As IDokumentenmanagement
    ' GetFolderByPath and ReplaceInvalidFolderNameChars write no log.
    Private ReadOnly _OutlookHelper As New OutlookHelper(NullLogger(Of OutlookHelper).Instance)

    Public Sub New(pDbConnection As DbConnection, pLogger As ILogger, pDms As IDokumentenmanagement)
        _DbConnection = pDbConnection
        _Logger = pLogger
        _Dms = pDms
    End Sub

    Public Function Start(pintFirmenNr As Integer, pstrAdrNr As String, pstrPrjRepNr As String, pbolMailUeberwachungBenutzerSpez As Boolean) As MailImportResult Implements IMailImporter.Start
        Try
            If Not OutlookHelper.IsOutlookInstalled Then
                Return New MailImportResult With {.ErrorCode = EnumErrorCode.OutlookNotInstalled, .Message = "Kein Outlook installiert."}
            End If

            Dim tenantL As New Multitenancy.TenantService(pintFirmenNr)
            Dim strErrorL As String = ""
            Dim mloL = New Data.MailOrdnerRepository(_DbConnection, tenantL).GetUeberwachungsOrdner(Environment.MachineName & "\" & Environment.UserName, pbolMailUeberwachungBenutzerSpez, strErrorL)
            If Not String.IsNullOrEmpty(strErrorL) Then
                Return New MailImportResult With {.ErrorCode = EnumErrorCode.CriticalError, .Message = "Fehler beim Lesen des Überwachungsordners aus der Datenbank", .Details = strErrorL}
            End If
            If IsNothing(mloL) Then
                Return New MailImportResult With {.ErrorCode = EnumErrorCode.ImportFolderNotFound, .Message = "Es wurde kein Überwachungsordner definiert."}
            End If

            ' "R123" is repair 123, any other first letter a project.
            Dim bolReparaturL As Boolean = Left(pstrPrjRepNr, 1) = "R"
            ' Mid drops the leading letter, so "P4711" and "R4711" both look up number 4711, with
            ' the repair flag telling them apart.
            Dim strSuchbegriffL = New Data.PrjRepRepository(_DbConnection, tenantL).GetPrjRepSuchbegriff(bolReparaturL, Mid(pstrPrjRepNr, 2))

            ' The root folder is checked on its own, so a missing watched folder gives
            ' ImportFolderNotFound and not ProjectFolderNotFound.
            If IsNothing(_OutlookHelper.GetFolderByPath(mloL.OrdnerName)) Then
                Return New MailImportResult With {.ErrorCode = EnumErrorCode.ImportFolderNotFound, .Message = $"Überwachungsordner {mloL.OrdnerName} nicht gefunden."}
            End If
            ' Invalid characters are removed, not replaced, so the Outlook subfolder must be named
            ' exactly like this, e.g. "P4711 " plus the cleaned search term.
            Dim strSubfolderL = _OutlookHelper.ReplaceInvalidFolderNameChars($"{pstrPrjRepNr} {strSuchbegriffL}", "")
            Dim fldProjectL As Outlook.Folder = _OutlookHelper.GetFolderByPath($"{mloL.OrdnerName}\{strSubfolderL}")
            If IsNothing(fldProjectL) Then
                Return New MailImportResult With {.ErrorCode = EnumErrorCode.ProjectFolderNotFound, .Message = $"Keine Überwachung zu {If(bolReparaturL, "Reparatur-", "")}Projekt {Mid(pstrPrjRepNr, 2)} festgelegt."}
            End If

            Dim lstImportedL As New List(Of String)
            ' Non-mail items such as meeting requests fail the TryCast and are skipped. If an
            ' import throws partway through, the mails already added stay in the DMS and the next
            ' run skips them, but the result holds no ID list.
            For Each itm As Object In fldProjectL.Items
                Dim mailL As Outlook.MailItem = TryCast(itm, Outlook.MailItem)
                If mailL IsNot Nothing AndAlso Not MailImportiert(mailL, pintFirmenNr, pstrPrjRepNr) Then
                    MailImportieren(mailL, pintFirmenNr, pstrAdrNr, pstrPrjRepNr)
                    lstImportedL.Add(mailL.EntryID)
                End If
            Next

            ' Gives "Keine neuen Mails " for 0, "1 neue Mail " for 1, and "3 neue Mails " for 3.
            Dim strMessageL = If(lstImportedL.Count = 0, "Keine neuen Mails ", $"{lstImportedL.Count} neue Mail{If(lstImportedL.Count > 1, "s", "")} ")
            If Not String.IsNullOrEmpty(pstrPrjRepNr) Then
                strMessageL &= $"zu {If(bolReparaturL, "Reparatur-", "")}Projekt {Mid(pstrPrjRepNr, 2)} "
            End If
            Return New MailImportResult With {.ErrorCode = EnumErrorCode.Success, .Message = strMessageL & "importiert.", .ImportedMailEntryIds = lstImportedL.ToArray}

        Catch ex As Exception
            _Logger.LogError(ex, "Mail-Import {FirmenNr} {AdrNr} {PrjRepNr}", pintFirmenNr, pstrAdrNr, pstrPrjRepNr)
            Return New MailImportResult With {.ErrorCode = EnumErrorCode.CriticalError, .Message = ex.Message, .Details = ErrorHelper.GetErrMsg(ex, False)}
        End Try
    End Function

    Public Function StartAsync(pintFirmenNr As Integer, pstrAdrNr As String, pstrPrjRepNr As String, pbolMailUeberwachungBenutzerSpez As Boolean) As Task(Of MailImportResult) Implements IMailImporter.StartAsync
        ' Runs Start on a thread-pool thread. Start catches its own exceptions, so the task
        ' finishes with a result rather than faulting.
        Return Task.Run(Function() Start(pintFirmenNr, pstrAdrNr, pstrPrjRepNr, pbolMailUeberwachungBenutzerSpez))
    End Function

    ''' <summary>
    ''' File name of the mail in the DMS: the subject without invalid characters, at most 100 characters, or "kein Betreff".
    ''' </summary>
    Private Shared Function GetMailFileName(pMail As Outlook.MailItem) As String
        ' If the helper returns Nothing it becomes "". A subject left empty after cleaning and
        ' trimming gives "kein Betreff.msg", so all such mails share one file name and differ only
        ' by sent date.
        Dim strBetreffL = Left(If(Helpers.FileNameHelper.ReplaceInvalidFileNameChars(pMail.Subject, ""), ""), 100).Trim
        Return If(String.IsNullOrEmpty(strBetreffL), "kein Betreff", strBetreffL) & ".msg"
    End Function

    Private Function MailImportiert(pMail As Outlook.MailItem, pintFirmenNr As Integer, pstrPrjRepNr As String) As Boolean
        Dim filterL As New DokumentSuchFilter With {.FirmenNr = pintFirmenNr, .FirmenNrSuchen = True,
                                                    .AuftragKey = pstrPrjRepNr, .AuftragKeySuchen = True,
                                                    .KategorieCodexID = MailKategorieID, .KategorieCodexIDSuchen = True,
                                                    .Filename = GetMailFileName(pMail), .FilenameSuchen = True}
        ' A mail counts as imported only if a document with the same company, project key,
        ' category and file name has a creation time exactly equal to SentOn. Two mails with the
        ' same subject but different send times are both imported.
        Return _Dms.GetDokumente(filterL, False, False).Any(Function(d) d.ErstelltAm.HasValue AndAlso d.ErstelltAm.Value = pMail.SentOn)
    End Function

    Private Sub MailImportieren(pMail As Outlook.MailItem, pintFirmenNr As Integer, pstrAdrNr As String, pstrPrjRepNr As String)
        ' The GUID name keeps parallel imports apart. CreateDirectory does nothing if the folder
        ' exists, and Finally deletes the file even when adding it to the DMS fails.
        Dim strTempPathL = Path.Combine(Path.GetTempPath(), "WinMail")
        Directory.CreateDirectory(strTempPathL)
        Dim strMailFilePathL = Path.Combine(strTempPathL, Guid.NewGuid.ToString & ".msg")
        pMail.SaveAs(strMailFilePathL)
        Try
            ' erstelltAm and dateiname are the values MailImportiert compares later. Changing
            ' either here makes every mail import again on each run.
            _Dms.DokumentHinzufuegen(pintFirmenNr, strMailFilePathL, MailKategorieID, pMail.Subject, "", "",
                                     auftragKey:=pstrPrjRepNr, kundeID:=pstrAdrNr, erstelltDurch:="WinMail", erstelltAm:=pMail.SentOn,
                                     dateiname:=GetMailFileName(pMail), datenQuelle:="WinMail")
        Finally
            File.Delete(strMailFilePathL)
        End Try
    End Sub

End Class
