' Merges the mail-folder settings stored in the database for the current computer user with the
' folders Outlook currently exposes, and writes edited settings back. GetDataMailOrdner reads the
' stored rows, adds a blank entry for each Outlook folder path not yet stored, marks the default
' inbox and sorts by name. SetDataMailOrdner keeps only entries with at least one flag set, stamps
' user and change data, deletes the user's previous rows and inserts the kept ones. Both methods
' report failures through the ByRef message string, prefixed with the German description of the
' step in progress, rather than by throwing.
Imports CommonWinArchiv.Classes
Imports Common.VB.Classes

Namespace CommonWinArchiv.Classes
Public Class MailOrdnerService
    Private _ComputerUser As String
    Private _DA As Common.VB.Classes.DataAccess
    Private _MailUeberwachungBenutzerSpez As Boolean
    Private _OutlookHelper As OutlookHelper

    Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess,
                   ByVal pstrComputerUser As String,
                   ByVal pbolMailUeberwachungBenutzerSpez As Boolean,
                   Optional ByVal pOutlookHelper As OutlookHelper = Nothing)

        _DA = pDA
        _ComputerUser = pstrComputerUser
        _MailUeberwachungBenutzerSpez = pbolMailUeberwachungBenutzerSpez
        ' Without an injected helper, a new OutlookHelper is built with a logger that discards
        ' output.
        _OutlookHelper = If(pOutlookHelper, New OutlookHelper(Microsoft.Extensions.Logging.Abstractions.NullLogger.Instance))
    End Sub

    Public Function GetDataMailOrdner(ByRef prefstrErrMsg As String) As List(Of Common.VB.Data.Entities.MailOrdner)
        Dim result As New List(Of Common.VB.Data.Entities.MailOrdner)
        prefstrErrMsg = ""

        ' strAktion is updated before each step, so both the early-exit messages and the catch
        ' block name the step that failed.
        Dim strAktion As String = ""
        Try
            strAktion = "Lesen der Mail-Ordner-Einstellungen aus der Datenbank"
            Dim objMODataAccess As New Common.VB.Data.Repositories.MailOrdnerRepository(_DA)

            Dim strErrMsg As String = ""
            ' The repository reports errors through strErrMsg instead of an exception; a non-empty
            ' message leaves via Exit Try, and the method returns the still-empty result list.
            Dim listMailOrdner As List(Of Common.VB.Data.Entities.MailOrdner) = objMODataAccess.GetListByComputerUser(_ComputerUser, _MailUeberwachungBenutzerSpez, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                prefstrErrMsg = "Fehler beim " & strAktion & vbCrLf & vbCrLf & strErrMsg
                Exit Try
            End If

            strAktion = "Einlesen der Mail-Ordner aus Outlook"
            Dim endListOrdner As List(Of Microsoft.Office.Interop.Outlook.Folder) = _OutlookHelper.GetAllFolders().ToList()
            Dim listOrdnerPfade As New List(Of String)
            Dim listMessages As New List(Of String)

            ' Each FolderPath read has its own handler, so a folder whose path cannot be read is
            ' skipped instead of aborting the scan; identical messages are collected once and
            ' logged together as one warning.
            For Each currentOrdner In endListOrdner
                Try
                    listOrdnerPfade.Add(currentOrdner.FolderPath)
                Catch ex As Exception
                    Dim strMsg As String = ex.GetType().Name & ": " & ex.Message
                    If Not listMessages.Contains(strMsg) Then
                        listMessages.Add(strMsg)
                    End If
                End Try
            Next

            If listMessages.Count > 0 Then
                Logging.Logger.WriteEntry("MailOrdnerService.GetDataMailOrdner: Fehler beim Einlesen der Mail-Ordner aus Outlook:" & vbCrLf & String.Join(vbCrLf, listMessages),
                                Diagnostics.TraceEventType.Warning, "")
            End If

            For Each strOrdnerPfad As String In listOrdnerPfade
                ' Outlook folder paths start with backslashes, e.g. "\\Konto\Posteingang" becomes
                ' "Konto\Posteingang"; stored names are compared in this form, case-insensitively,
                ' so a stored "KONTO\POSTEINGANG" also matches.
                Dim strPfad = strOrdnerPfad.TrimStart("\"c)
                Dim objMO As Common.VB.Data.Entities.MailOrdner = listMailOrdner.FirstOrDefault(Function(mo) mo.OrdnerName.ToUpper = strPfad.ToUpper)
                ' New entries carry only user and name, so their flags stay at the entity
                ' defaults; stored rows without a matching Outlook folder remain in the list.
                If IsNothing(objMO) Then
                    listMailOrdner.Add(New Common.VB.Data.Entities.MailOrdner With {
                                       .ComputerUser = _ComputerUser,
                                       .OrdnerName = strPfad
                                       })
                End If
            Next

            ' All DefaultOrdner flags are cleared first so that only the current inbox ends up
            ' marked, even if the database had flagged another folder.
            strAktion = "Ermitteln des Posteingangsordners des Standard-Mail-Kontos"
            'Funktion "uncheck all" ausführen
            listMailOrdner.ForEach(Sub(mo) mo.DefaultOrdner = False)
            'Ordner Posteingang des Standard-Mail-Kontos ermitteln
            Dim strMailPfadDefault As String = OutlookHelper.Application.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox).FolderPath
            Dim strPfadDefault As String = strMailPfadDefault.TrimStart("\"c)

            'Posteingang-Ordner in der Datenbanktabelle als DefaultOrdner markieren
            Dim moDefault As Common.VB.Data.Entities.MailOrdner = listMailOrdner.FirstOrDefault(Function(mo) mo.OrdnerName.ToUpper = strPfadDefault.ToUpper)
            ' If the inbox is not in the list, no entry is marked as default.
            If Not IsNothing(moDefault) Then
                moDefault.DefaultOrdner = True
            End If

            'Sortieren nach Namen
            result = listMailOrdner.OrderBy(Function(mo) mo.OrdnerName).ToList()

        Catch ex As Exception
            ' Because result is assigned only after sorting, any exception returns an empty list
            ' together with this message.
            prefstrErrMsg = "Fehler beim " & strAktion & vbCrLf & vbCrLf & ErrorHelper.GetErrMsg(ex, False)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Entries where none of Anzeigen, UeberwachungsOrdner or AbgeschlosseneProjekteOrdner is set
    ''' are not saved; since the old rows are deleted first, those folders drop out of the table and
    ''' reappear as blank entries on the next GetDataMailOrdner.
    ''' </summary>
    Public Sub SetDataMailOrdner(ByVal plisMailOrdner As List(Of Common.VB.Data.Entities.MailOrdner), ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Dim strAktion As String = ""
        Try
            strAktion = "Übernehmen der Mail-Ordner-Einstellungen"

            'Reduzieren auf die Ordner, für die Einstellungen vorgenommen wurden (zur Performance-Optimierung)
            Dim listMailOrdner As List(Of Common.VB.Data.Entities.MailOrdner) = plisMailOrdner.Where(Function(mo) mo.Anzeigen Or mo.UeberwachungsOrdner Or mo.AbgeschlosseneProjekteOrdner).ToList()

            'User übernehmen/löschen für den nächsten Durchlauf
            Dim dtNow As Date = Date.Now
            ' dtNow is captured once before the loop, so all entries saved together share one
            ' change time.
            For Each objMailOrdner In listMailOrdner
                ' With user-specific monitoring every entry gets the user; otherwise monitoring
                ' and completed-projects folders get an empty user and become shared. Example:
                ' with _MailUeberwachungBenutzerSpez False, an entry with UeberwachungsOrdner True
                ' is saved with ComputerUser "", while a display-only entry keeps the user.
                With objMailOrdner
                    'User leeren für alle gemeinsamen Ordner (Ausnahme Gemeinsamer Posteingang)
                    If _MailUeberwachungBenutzerSpez Or Not (objMailOrdner.UeberwachungsOrdner Or objMailOrdner.AbgeschlosseneProjekteOrdner) Then
                        .ComputerUser = _ComputerUser
                    Else
                        .ComputerUser = ""
                    End If
                    '---Revisionssicherheit---
                    .GeaendertWann = dtNow
                    .GeaendertWer = _ComputerUser
                    '-------------------------
                End With
            Next

            strAktion = "Löschen der vorherigen Mail-Ordner-Einstellungen aus der Datenbank"
            Dim objMODataAccess As New Common.VB.Data.Repositories.MailOrdnerRepository(_DA)
            Dim strErrMsg As String = ""
            ' The user's previous rows are deleted before any insert, so after a successful run
            ' the table holds the kept entries; if the delete reports an error, nothing is
            ' inserted.
            objMODataAccess.DeleteByComputerUser(_ComputerUser, _MailUeberwachungBenutzerSpez, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                prefstrErrMsg = "Fehler beim " & strAktion & vbCrLf & vbCrLf & strErrMsg
                Exit Try
            End If

            strAktion = "Speichern der Mail-Ordner-Einstellungen in der Datenbank"

            For Each objMailOrdner In listMailOrdner
                objMODataAccess.Insert(objMailOrdner, strErrMsg)
                ' The first insert error stops the loop; entries inserted before it stay in the
                ' table.
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    prefstrErrMsg = "Fehler beim " & strAktion & vbCrLf & vbCrLf & strErrMsg
                    Exit For
                End If
            Next

        Catch ex As Exception
            prefstrErrMsg = "Fehler beim " & strAktion & vbCrLf & vbCrLf & ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub
End Class
End Namespace
