' Wraps a document-management API object so that each call reports its outcome through a
' DokuManServiceResult instead of the API's LastError text. Each wrapper calls the API and then
' checks LastError. A non-empty value yields an Error result with a German message and the API
' text as Details; otherwise the result is OK, with any return value in PayLoad.
' DokumentNeuAbspeichern chains GetDokumentByGUID, GetDokumentDatei and DokumentDateiAustauschen
' to store a document's own file again. The generic result class adds PayLoad to the base result,
' whose ShowMsg displays it.
Imports System.IO
Imports System.Windows
Imports Common.VB.Dialogs
Imports Dokumentenmanagement.API

Namespace Services
Public Class DokuManService

    Private ReadOnly Property DokuMan As IDokumentenmanagement

    Public ReadOnly Property ComputerName As String
    Public ReadOnly Property UserId As Integer
    Public ReadOnly Property UserName As String

    ''' <summary>
    ''' The user name and ID are stored here and passed to the API only by Init, not on each call.
    ''' </summary>
    Public Sub New(dokuMan As IDokumentenmanagement, userName As String, userId As Integer, computerName As String)

        _DokuMan = dokuMan
        _UserName = userName
        _UserId = userId
        _ComputerName = computerName

    End Sub

    ''' <summary>
    ''' The OCR flag is written only when a value is given, after Init. Passing Nothing leaves the
    ''' API's current SharedOCRTextErkennung setting unchanged.
    ''' </summary>
    Public Function Init(sqlServerName As String, sqlUserName As String, sqlPassword As String, appName As String, Optional ocrTextErkennung As Boolean? = Nothing) As DokuManServiceResult
        DokuMan.Init(sqlServerName, sqlUserName, sqlPassword, UserName, UserId, appName)
        If (ocrTextErkennung.HasValue) Then
            DokuMan.SharedOCRTextErkennung = ocrTextErkennung.Value
        End If

        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
            Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {
                .Message = "Fehler beim Initialisieren der Schnittstelle zu WinArchivDMS",
                .Details = DokuMan.LastError
            }
        Else
            Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)
        End If
    End Function

    Public Function GetPdfDokumenteOhneOcrText(nurDokumenteOhneVolltext As Boolean) As DokuManServiceResult(Of List(Of Dokument))

        ' The filter selects rows whose Filename ends in .pdf and whose OCRTextErkannt column is
        ' NULL.
        Dim sqlFilter As String = "[Filename] LIKE '%.pdf'"

        sqlFilter += " AND OCRTextErkannt IS NULL"

        If (nurDokumenteOhneVolltext) Then
            ' With the flag set, a document also qualifies if Volltext is NULL, or if it contains
            ' no letter e and is empty once line feeds and carriage returns become spaces and
            ' leading spaces are trimmed. Because AND binds tighter than OR, both of those latter
            ' tests must hold together.
            sqlFilter += " AND (Volltext IS NULL OR NOT Volltext LIKE '%e%' AND LTrim(REPLACE(REPLACE(Volltext, CHAR(10), ' '), CHAR(13), ' ')) = '')"
        End If

        Dim list As List(Of Dokument) = DokuMan.GetDokumenteBySQL(sqlFilter, False, False)
        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
            Return New DokuManServiceResult(Of List(Of Dokument))(DokuManServiceResult.ResultCode.Error) With {
                .Message = "Fehler beim Suchen der PDF-Dokumente ohne OCR-Texterkennung",
                .Details = DokuMan.LastError
            }
        Else
            Return New DokuManServiceResult(Of List(Of Dokument))(DokuManServiceResult.ResultCode.OK) With {
                .PayLoad = list
            }
        End If
    End Function

    Public Function GetDokumentByGUID(dokumentGUID As String) As DokuManServiceResult(Of Dokument)
        Dim filter As New DokumentSuchFilter With {
            .DokumentGUIDSuchen = True,
            .DokumentGUID = dokumentGUID
        }
        ' Only the first match is used. If none is found, the result is OK with a Nothing PayLoad,
        ' which DokumentNeuAbspeichern checks for.
        Dim dokument As Dokument = DokuMan.GetDokumente(filter, False, False).FirstOrDefault()
        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
            Return New DokuManServiceResult(Of Dokument)(DokuManServiceResult.ResultCode.Error) With {
                .Message = "Fehler beim Suchen des Dokuments mit der GUID " & dokumentGUID,
                .Details = DokuMan.LastError
            }
        Else
            Return New DokuManServiceResult(Of Dokument)(DokuManServiceResult.ResultCode.OK) With {
                .PayLoad = dokument
            }
        End If
    End Function

    Public Function GetDokumentDatei(dokumentGUID As String) As DokuManServiceResult(Of String)
        Dim datei As String = DokuMan.GetDokumentDatei(dokumentGUID)
        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
            Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {
                .Message = "Fehler beim Auslesen der Dokumentdatei mit der GUID " & dokumentGUID,
                .Details = DokuMan.LastError
            }
        Else
            Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.OK) With {
                .PayLoad = datei
            }
        End If
    End Function

    ''' <summary>
    ''' checkoutStatusPruefen defaults to True, and the two trailing API arguments are always an
    ''' empty string and Nothing.
    ''' </summary>
    Public Function DokumentDateiAustauschen(dokumentGUID As String, dateipfad As String, Optional dateiname As String = "", Optional checkoutStatusPruefen As Boolean = True) As DokuManServiceResult
        DokuMan.DokumentDateiAustauschen(dokumentGUID, dateipfad, dateiname, checkoutStatusPruefen, "", Nothing)
        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
            Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {
                .Message = "Fehler beim Austauschen des Dokuments mit der GUID " & dokumentGUID,
                .Details = DokuMan.LastError
            }
        Else
            Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)
        End If
    End Function

    ''' <summary>
    ''' Replaces a document's file with the file the API returns for it, keeping the stored Filename
    ''' and skipping the checkout check. A failing step returns Error with its message appended to
    ''' the common prefix, while a GUID with no database row returns Cancel instead.
    ''' </summary>
    Public Function DokumentNeuAbspeichern(dokumentGUID As String) As DokuManServiceResult
        Dim datei As String = ""
        Try
            Dim error_Message = "Fehler beim Neu-Abspeichern des Dokuments mit der GUID " & dokumentGUID
            Dim resultDokument = GetDokumentByGUID(dokumentGUID)
            If (resultDokument.Result <> DokuManServiceResult.ResultCode.OK) Then
                Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {
                        .Message = $"{error_Message}: {resultDokument.Message}",
                        .Details = resultDokument.Details
                    }
            End If
            Dim dokument = resultDokument.PayLoad

            If (IsNothing(dokument)) Then
                Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Cancel) With {
                        .Message = error_Message,
                        .Details = $"Das Dokument mit der GUID {dokumentGUID} wurde nicht in der Datenbank gefunden"
                    }
            End If

            Dim resultDatei = GetDokumentDatei(dokumentGUID)
            If (resultDatei.Result <> DokuManServiceResult.ResultCode.OK) Then
                Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {
                        .Message = $"{error_Message}: {resultDatei.Message}",
                        .Details = resultDatei.Details
                    }
            End If
            datei = resultDatei.PayLoad


            Dim checkoutStatusPruefen As Boolean = False
            Dim resultAustauschen = DokumentDateiAustauschen(dokumentGUID, datei, dokument.Filename, checkoutStatusPruefen)
            If (resultAustauschen.Result <> DokuManServiceResult.ResultCode.OK) Then
                Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {
                        .Message = $"{error_Message}: {resultAustauschen.Message}",
                        .Details = resultAustauschen.Details
                    }
            End If

            Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)

        Finally
            ' Deletes whatever path GetDokumentDatei returned on every exit, including early
            ' returns and exceptions. datei stays empty until that call succeeds, so nothing is
            ' deleted earlier, and delete errors are swallowed.
            If (Not String.IsNullOrEmpty(datei)) Then
                Try
                    File.Delete(datei)
                Catch ex As Exception

                End Try
            End If
        End Try

    End Function


End Class


''' <summary>
''' Outcome of a service call: Result holds OK, Cancel or Error, Message is the headline, and
''' Details carries the underlying API text.
''' </summary>
Public Class DokuManServiceResult

    Public Enum ResultCode
        OK = 0
        Cancel = 1
        [Error] = 2
    End Enum

    Public Property Details As String
    Public Property Message As String
    Public Property Result As ResultCode

    Public Sub New(penuResult As ResultCode)
        Result = penuResult
    End Sub

    ''' <summary>
    ''' Shows nothing when Message is empty. Error gets an error icon and the caption suffix
    ''' Fehlermeldung; any other code gets an information icon and Hinweis. With Details present the
    ''' CdMsgBox dialog is used to include them; otherwise a plain MessageBox is shown.
    ''' </summary>
    Public Sub ShowMsg(pstrAppName As String)
        'Anzeige einer Windows MessageBox mit Fehlermeldung
        If Not String.IsNullOrEmpty(Me.Message) Then
            Dim penuIcon = If(Me.Result = ResultCode.Error, MessageBoxImage.Error, MessageBoxImage.Information)
            Dim strCaption As String = pstrAppName & " - " & If(Me.Result = ResultCode.Error, "Fehlermeldung", "Hinweis")
            If String.IsNullOrEmpty(Me.Details) Then
                MessageBox.Show(Me.Message, strCaption, MessageBoxButton.OK, penuIcon)
            Else
                CdMsgBox.ShowMsg(Me.Message, strCaption, Me.Details, "Details", MessageBoxButton.OK, penuIcon, MessageBoxResult.None)
            End If
        End If
    End Sub

End Class


''' <summary>
''' Adds a typed PayLoad, which the service sets only on OK results; on Error it keeps its default
''' value.
''' </summary>
Public Class DokuManServiceResult(Of TPayLoad)

    Inherits DokuManServiceResult

    Public Property PayLoad As TPayLoad

    Public Sub New(penuResult As ResultCode)
        MyBase.New(penuResult)
    End Sub

End Class
End Namespace
