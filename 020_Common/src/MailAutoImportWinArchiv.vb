Imports CommonWinArchiv.Classes
Imports Common.VB.Classes.PathHelper
Imports System.IO
Imports MsgReader.Outlook

''' <summary>
''' Importiert Mails in den Mail-Ordner
''' </summary>
Public Class MailAutoImportWinArchiv
    Inherits MailAutoImportBase

    ''' <summary>
    ''' ermittelt den Dateipfad für eine Mail
    ''' </summary>
    ''' <param name="pMail">Mail</param>
    ''' <param name="pstrAdrNr">Adress-Nummer z.B.12345</param>
    ''' <param name="pstrPrjRepNr">Projekt- bzw. Reparatur-Nummer z.B.P1234 oder R1234</param>
    ''' <returns>Dateipfad</returns>
    Public Shared Function GetMailFilePath(pMail As Microsoft.Office.Interop.Outlook.MailItem, ByVal pstrAdrNr As String, ByVal pstrPrjRepNr As String) As String
        ' A number that is only its prefix letter, e.g. "P", or an empty number is passed on as
        ' "".
        Dim strPrjRepNr As String = If(String.IsNullOrEmpty(Mid(pstrPrjRepNr, 2)), "", pstrPrjRepNr)

        Dim strMailPath = WinArchivData.ProjektData.GetSearchPath(pstrAdrNr, strPrjRepNr, WinArchivData.ArchivKategorie.EnumInterneKategorie.Mail)
        If String.IsNullOrEmpty(strMailPath) Then
            Throw New Exception("Der Mails-Dokumente-Pfad konnte nicht ermittelt werden.")
        End If

        Dim strBetreff As String = ""
        If Not String.IsNullOrEmpty(pMail.Subject) Then
            strBetreff = pMail.Subject
            strBetreff = ReplaceInvalidFileNameChars(strBetreff, "")
            ' The subject is limited to 100 characters. If it is blank or left empty after
            ' cleaning, it becomes "kein Betreff".
            strBetreff = Left(strBetreff, 100).Trim
        End If
        If String.IsNullOrEmpty(strBetreff) Then
            strBetreff = "kein Betreff"
        End If

        Dim strMailFilePath As String = strMailPath & "\" & strBetreff & ".msg"
        'evtl. gibt es schon eine Datei mit diesem Namen
        If File.Exists(strMailFilePath) Then
            Dim dbf_Datum As Date? = Nothing
            'das Datum der vorhandenen Mail ermitteln
            Try
                Using vorMail As New Storage.Message(strMailFilePath, IO.FileAccess.Read)
                    dbf_Datum = If(vorMail.SentOn, vorMail.ReceivedOn)?.DateTime
                End Using
            Catch ex As Exception
            End Try
            ' An existing file that cannot be read gets a date no real mail carries, so the new
            ' mail always gets the timestamped name.
            If Not dbf_Datum.HasValue Then dbf_Datum = #1/1/4501#
            'das Datum der neuen Mail ermitteln
            Dim msg_Datum As Date = If(pMail.Sent, pMail.SentOn, pMail.ReceivedTime)

            'die beiden Datümer vergleichen
            'wenn sie unterschiedlich sind
            'der Dateiname soll um das Datum erweitert werden
            If msg_Datum.ToString("yyyyMMddHHmmss") <> dbf_Datum.Value.ToString("yyyyMMddHHmmss") Then
                strMailFilePath = Path.GetDirectoryName(strMailFilePath) & "\" & Path.GetFileNameWithoutExtension(strMailFilePath) & " " & msg_Datum.ToString("yyyyMMddHHmmss") & ".msg"
            End If
        End If

        Return strMailFilePath
    End Function

    Protected Overrides Sub MailImportieren(pMail As Microsoft.Office.Interop.Outlook.MailItem, ByVal pstrMailFilePath As String, ByVal pstrAdrNr As String, ByVal pstrPrjRepNr As String)
        Dim strMailFilePath As String = GetMailFilePath(pMail, pstrAdrNr, pstrPrjRepNr)

        Dim dir = Path.GetDirectoryName(strMailFilePath)
        If Not System.IO.Directory.Exists(dir) Then
            System.IO.Directory.CreateDirectory(dir)
        End If

        ' Copy does not overwrite and throws if the target already exists.
        File.Copy(pstrMailFilePath, strMailFilePath)
    End Sub

    Protected Overrides Function MailImportiert(pMail As Microsoft.Office.Interop.Outlook.MailItem, ByVal pstrAdrNr As String, ByVal pstrPrjRepNr As String) As Boolean
        ' Imported means the computed path exists, so this depends on the same-date rule in
        ' GetMailFilePath.
        Return File.Exists(GetMailFilePath(pMail, pstrAdrNr, pstrPrjRepNr))
    End Function

End Class
