' Wraps a document-management API and turns its error reporting into DokuManServiceResult objects.
' After each API call the methods read DokuMan.LastError first, mapping any text there to
' ResultCode.Error with that text as Details; where a call also returns a success flag and an
' error text, those are checked next and map to Cancel with a user message. Anything else is OK,
' with a payload when the generic result type is returned. DokumentAuschecken relies on
' DokumentZuruecksetzen to release its own checkout when the local file cannot be provided, and
' the user and computer names from the constructor decide whether an existing checkout belongs to
' this caller.
Imports System.Windows
Imports Common.VB.Dialogs

Public Class DokuManService
	Private ReadOnly _AppName As String
	''' <summary>
	''' Together with _UserName, compared with the checkout record to recognise a checkout held by
	''' this user on this computer.
	''' </summary>
	Private ReadOnly _ComputerName As String
	Private ReadOnly _UserName As String

	Public ReadOnly Property DokuMan As Dokumentenmanagement.API.IDokumentenmanagement

	Public Sub New(pDokuMan As Dokumentenmanagement.API.IDokumentenmanagement,
								 pstrAppName As String,
								 pstrUserName As String,
								 pstrComputerName As String)
		_DokuMan = pDokuMan
		_AppName = pstrAppName
		_UserName = pstrUserName
		_ComputerName = pstrComputerName
	End Sub

	Public Function DokumentAuschecken(pstrDokumentGUID As String, pbolCancelIfCheckedOutByCurrentUser As Boolean) _
	As DokuManServiceResult(Of String)

		' Returns the local path of the checked-out file as PayLoad. A checkout already held by
		' this user on this computer is reused without a new checkout call, unless
		' pbolCancelIfCheckedOutByCurrentUser is True, in which case the checkout is attempted
		' anyway and the API's answer decides the result; a Nothing checkout record counts as not
		' held.
		Dim ldcoDocCheckOut As Dokumentenmanagement.API.DokumentCheckout = DokuMan.GetDokumentCheckout(pstrDokumentGUID)
		If Not String.IsNullOrEmpty(DokuMan.LastError) Then _
		Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {
			.Message = "Fehler Ermitteln des Bearbeitungs-Status des Dokuments",
			.Details = DokuMan.LastError
		}
		Dim lbolAlreadyCheckedOutByThisUser As Boolean = Not IsNothing(ldcoDocCheckOut) _
		AndAlso ldcoDocCheckOut.AusgechecktDurch = _UserName _
		AndAlso ldcoDocCheckOut.Computer = _ComputerName

		Dim lstrFile As String
		If pbolCancelIfCheckedOutByCurrentUser Or Not lbolAlreadyCheckedOutByThisUser Then
			Dim lstrError As String = ""
			Dim lbolOK As Boolean = DokuMan.DokumentAuschecken(pstrDokumentGUID, _AppName, lstrError)
			If Not String.IsNullOrEmpty(DokuMan.LastError) Then
				Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {
					.Message = "Fehler beim Auschecken des Dokuments", .Details = DokuMan.LastError
				}
			End If
			' With reason text the Cancel message reads "Das Dokument konnte aus folgendem Grund
			' nicht zur Bearbeitung geöffnet werden:", then a blank line and the reason; without
			' it, the reason clause is left out.
			If Not lbolOK Or Not String.IsNullOrEmpty(lstrError) Then _
			Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Cancel) With {
				.Message = "Das Dokument konnte" _
				& If(String.IsNullOrEmpty(lstrError), "", " aus folgendem Grund") _
				& " nicht zur Bearbeitung geöffnet werden" & If(String.IsNullOrEmpty(lstrError), "",
																												":" & vbNewLine & vbNewLine & lstrError)
			}
		End If

		'
		' AudsgecheckteDatei besorgen:
		'
		lstrFile = DokuMan.GetAusgecheckteDokumentDatei(pstrDokumentGUID)
		If Not IO.File.Exists(lstrFile) Or Not String.IsNullOrEmpty(DokuMan.LastError) Then
			' LastError is read before the undo call so the Details describe the failed file
			' retrieval; the undo's own result is ignored.
			Dim lstrErrDetail As String = DokuMan.LastError
			' Only a checkout made by this call is undone; one the user already held stays in
			' place.
			If Not lbolAlreadyCheckedOutByThisUser Then _
			DokumentZuruecksetzen(pstrDokumentGUID)
			Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {
				.Message = "Fehler beim Bereitstellen des Dokuments zur Bearbeitung", .Details = lstrErrDetail
			}
		End If

		Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.OK) With {.PayLoad = lstrFile}

	End Function

	Public Function DokumentDateiAustauschen(pstrDokumentGUID As String, pstrDokumentDateiPfad As String,
																					 Optional pstrDokumentName As String = "") _
	As DokuManServiceResult

		DokuMan.DokumentDateiAustauschen(pstrDokumentGUID,
																		 pstrDokumentDateiPfad,
																		 pstrDokumentName,
																		 True,
																		 "",
																		 Nothing)
		' The outcome is judged from LastError alone.
		If Not String.IsNullOrEmpty(DokuMan.LastError) Then _
		Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {
			.Message = "Fehler beim Austauschen des Dokuments", .Details = DokuMan.LastError
		}

		Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)

	End Function

	Public Function DokumentEinchecken(pstrDokumentGUID As String) As DokuManServiceResult

		Dim lstrError As String = ""
		Dim lbolOK As Boolean = DokuMan.DokumentEinchecken(pstrDokumentGUID, lstrError)
		If Not String.IsNullOrEmpty(DokuMan.LastError) Then _
		Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {
			.Message = "Fehler beim Einchecken des Dokuments", .Details = DokuMan.LastError
		}
		' A False result or a filled lstrError is a refusal rather than a technical failure, so it
		' yields Cancel with the reason appended as in DokumentAuschecken.
		If Not lbolOK Or Not String.IsNullOrEmpty(lstrError) Then _
		Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Cancel) With {
			.Message = "Das Dokument konnte" _
			& If(String.IsNullOrEmpty(lstrError), "", " aus folgendem Grund") _
			& " nicht gespeichert werden" & If(String.IsNullOrEmpty(lstrError), "",
																						":" & vbNewLine & vbNewLine & lstrError)
		}

		Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)

	End Function

	Public Function DokumentHinzufuegen(pDokument As Dokumentenmanagement.API.Dokument,
																			pstrDokumentDateiPfad As String) _
	As DokuManServiceResult(Of String)

		Dim lstrDokumentGuid As String = DokuMan.DokumentHinzufuegen(pDokument.FirmenNr,
																																 pstrDokumentDateiPfad,
																																 pDokument.KategorieCodexID,
																																 pDokument.Bezeichnung,
																																 pDokument.Schlagworte,
																																 pDokument.Volltext,
																																 pDokument.AuftragKey,
																																 If(Strings.Left(pDokument.AdresseKey, 1) = "K",
																																		Mid(pDokument.AdresseKey, 2),
																																		""),
																																 If(Strings.Left(pDokument.AdresseKey, 1) = "L",
																																		Mid(pDokument.AdresseKey, 2),
																																		""),
																																 If(Strings.Left(pDokument.AdresseKey, 1) = "A",
																																		Mid(pDokument.AdresseKey, 2),
																																		""),
																																 If(Strings.Left(pDokument.AdresseKey, 1) = "I",
																																		Mid(pDokument.AdresseKey, 2),
																																		""),
																																 If(Strings.Left(pDokument.AdresseKey, 1) = "S",
																																		Mid(pDokument.AdresseKey, 2),
																																		""),
																																 If(Strings.Left(pDokument.AdresseKey, 2) = "MA",
																																		Mid(pDokument.AdresseKey, 3),
																																		""),
																																 pDokument.ErstelltDurch,
																																 pDokument.ErstelltAm,
																																 pDokument.Filename,
																																 pDokument.OrdnerPfad,
																																 "",
																																 "",
																																 "")
		' An empty GUID counts as failure even when LastError is empty, in which case Details is
		' empty too; on success the new GUID is the PayLoad.
		If String.IsNullOrEmpty(lstrDokumentGuid) Or Not String.IsNullOrEmpty(DokuMan.LastError) Then _
		Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.Error) With {
			.Message = "Fehler beim Hinzufügen des Dokuments", .Details = DokuMan.LastError
		}
		Return New DokuManServiceResult(Of String)(DokuManServiceResult.ResultCode.OK) With {.PayLoad = lstrDokumentGuid}
	End Function

	Public Function DokumentUploaden(pintFirmenNr As Integer, pstrDokumentGUID As String,
																	 pstrGeraeteID As String,
																	 pstrAdresseKey As String,
																	 pstrAuftragKey As String,
																	 pstrKategorieID As String,
																	 pstrOrdnerPfad As String) _
	As DokuManServiceResult

		DokuMan.DokumentUploaden(pintFirmenNr,
														 pstrDokumentGUID,
														 pstrGeraeteID,
														 pstrAdresseKey,
														 pstrAuftragKey,
														 pstrKategorieID,
														 pstrOrdnerPfad)
		' The address key is passed unsplit, unlike in DokumentHinzufuegen, and success is judged
		' from LastError alone.
		If Not String.IsNullOrEmpty(DokuMan.LastError) Then _
		Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {
			.Message = "Fehler beim Hochladen des Dokuments", .Details = DokuMan.LastError
		}
		Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)
	End Function

	Public Function DokumentZuruecksetzen(pstrDokumentGUID As String) As DokuManServiceResult

		Dim lstrError As String = ""
		' Ends a checkout so the document is free for other users; DokumentAuschecken also calls
		' this to undo its own checkout.
		Dim lbolOK As Boolean = DokuMan.DokumentZuruecksetzen(pstrDokumentGUID, lstrError)
		If Not String.IsNullOrEmpty(DokuMan.LastError) Then _
		Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Error) With {
			.Message = "Fehler bei der Wiederfreigabe des Dokuments für andere Benutzer", .Details = DokuMan.LastError
		}
		If Not lbolOK Or Not String.IsNullOrEmpty(lstrError) Then _
		Return New DokuManServiceResult(DokuManServiceResult.ResultCode.Cancel) With {
			.Message = "Das Dokument konnte" _
			& If(String.IsNullOrEmpty(lstrError), "", " aus folgendem Grund") _
			& " nicht für andere Benutzer wieder freigegeben werden" & If(String.IsNullOrEmpty(lstrError), "",
																																		 ":" & vbNewLine & vbNewLine & lstrError)
		}

		'
		' Kein Fehler:
		'
		Return New DokuManServiceResult(DokuManServiceResult.ResultCode.OK)
	End Function

	Public Function GetBautagebücher(pstrAdresseKey As String, pstrAuftragKey As String, _
																																pdatDatum As Date?) _
	As DokuManServiceResult(Of List(Of Dokumentenmanagement.API.Dokument))

		Dim ldfiSuchFilter As New Dokumentenmanagement.API.DokumentSuchFilter With {
			.FirmenNrSuchen = True,
			.FirmenNr = AppSettings.FirmenNr,
			.AdresseKeySuchen = True,
			.AdresseKey = pstrAdresseKey,
			.AuftragKeySuchen = True,
			.AuftragKey = pstrAuftragKey,
			.KategorieCodexIDSuchen = True,
			.KategorieCodexID = "I57",
			.SuchbegriffSuchen = True,
			.Suchbegriff = "Bautagebuch"
		}
		' A date limits the folder-date range to that single day with the time removed; without
		' one, the folder date is not filtered.
		If pdatDatum.HasValue Then
			ldfiSuchFilter.OrdnerDatumVonSuchen = True
			ldfiSuchFilter.OrdnerDatumVon = pdatDatum.Value.Date
			ldfiSuchFilter.OrdnerDatumBisSuchen = True
			ldfiSuchFilter.OrdnerDatumBis = pdatDatum.Value.Date
		End If

		Dim llstDokumente As List(Of Dokumentenmanagement.API.Dokument) = DokuMan.GetDokumente(ldfiSuchFilter, False, False)
		If Not String.IsNullOrEmpty(DokuMan.LastError) Then _
		Return New DokuManServiceResult(Of List(Of Dokumentenmanagement.API.Dokument)) _
					(DokuManServiceResult.ResultCode.Error) With {
						.Message = "Fehler beim Einlesen der Bautagebücher", .Details = DokuMan.LastError
					}
		' Documents without a folder date are dropped from the result in either case.
		Dim llstBautagebücher As List(Of Dokumentenmanagement.API.Dokument) = (From d In llstDokumente
																																					 Where d.OrdnerDatum.HasValue _
																																					 ).ToList
		Return New DokuManServiceResult(Of List(Of Dokumentenmanagement.API.Dokument)) _
		(DokuManServiceResult.ResultCode.OK) With {.PayLoad = llstBautagebücher}
	End Function

End Class

''' <summary>
''' Outcome of a DokuManService call: Result, a user Message and optional technical Details.
''' </summary>
Public Class DokuManServiceResult

	Public Enum ResultCode
		OK
		Cancel
		[Error]
	End Enum

	Public Property Details As String
	Public Property Message As String
	Public Property Result As ResultCode

	Public Sub New(penuResult As ResultCode)
		Result = penuResult
	End Sub

	Public Sub ShowMsg(pstrAppName As String)
		' Without a Message nothing is shown, which covers every OK result DokuManService builds.
		If String.IsNullOrEmpty(Message) Then Exit Sub
		' Only Error gets the error icon and the title suffix Fehlermeldung; Cancel is shown with
		' the information icon as a Hinweis.
		Dim limgImage As MessageBoxImage = If(Result = ResultCode.Error, MessageBoxImage.Error, MessageBoxImage.Information)
		Dim lstrTitle As String = pstrAppName & " - " _
		& If(Result = ResultCode.Error, "Fehlermeldung", "Hinweis")
		' With Details, CdMsgBox receives them separately under the label Details; otherwise a
		' plain WPF MessageBox shows the message.
		If String.IsNullOrEmpty(Details) Then
			MessageBox.Show(Message, lstrTitle, MessageBoxButton.OK, limgImage)
		Else
			CdMsgBox.ShowMsg(Message, lstrTitle, Details, "Details", MessageBoxButton.OK, limgImage, MessageBoxResult.None)
		End If
	End Sub

End Class

''' <summary>
''' Adds a typed PayLoad, which DokuManService sets only on OK results, so it keeps its default
''' value for Cancel and Error.
''' </summary>
Public Class DokuManServiceResult(Of TPayLoad)
	Inherits DokuManServiceResult

	Public Property PayLoad As TPayLoad

	Public Sub New(penuResult As ResultCode)
		MyBase.New(penuResult)
	End Sub

End Class
