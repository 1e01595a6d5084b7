Imports MeldaRo.Entities
Imports MeldaRo.Interfaces
Imports Common.ExtensionMethods

Namespace Repositories
	''' <summary>
	''' Repository Mock class to handle Velvelor_Passwd Entities in mock table AllEntities
	''' </summary>
	''' <remarks></remarks>
	Public Class Velvelor_PasswdRepositoryMock
		Implements IVelvelor_PasswdRepository

		''' <summary>
		''' mock table to store records and simulate database
		''' </summary>
		''' <remarks></remarks>
		Private _AllEntities As List(Of Velvelor_Passwd)
		''' <summary>
		''' Built on first access and kept for the lifetime of this instance, so every new mock
		''' starts with the same two records (Nummer 108 and 107). Changes made through it stay
		''' visible until the instance is dropped.
		''' </summary>
		Private ReadOnly Property AllEntities As List(Of Velvelor_Passwd)
			Get
				If IsNothing(_AllEntities) Then
					_AllEntities = New List(Of Velvelor_Passwd)
					With _AllEntities
						.Add(New Velvelor_Passwd With {
							 .RecordNr = 1,
							 .Nummer = 108,
							 .Passwd = "X",
							 .Name = "108 Pwd 1",
							 .Tel = "",
							 .Fax = "",
							 .Handy = "",
							 .eMail = "",
							 .Homepage = "",
							 .Abteilung1 = "",
							 .Abteilung2 = "",
							 .Abteilung3 = "",
							 .Kurzzeichen = "",
							 .FIBUKonto = "",
							 .SQLUser = "",
							 .SQLPasswd = "",
							 .BenutzEinf = True,
							 .AndereBenutzÄndern = True,
							 .FirmaEinf = True,
							 .FirmaLösch = True,
							 .KonfigÄndern = True,
							 .Login = True,
							 .Lohndaten = True,
							 .ArtLeistÄndern = True,
							 .AufrufFirmendaten = True,
							 .AufrufKunden = True,
							 .AufrufLieferanten = True,
							 .AufrufArchitekten = True,
							 .AufrufInteressenten = True,
							 .AufrufAdressen = True,
							 .AufrufArtikel = True,
							 .AufrufLeistungen = True,
							 .AufrufLV = True,
							 .AufrufSVSatz = True,
							 .AufrufStammdaten = True,
							 .AufrufProjekt = True,
							 .AufrufReparatur = True,
							 .AufrufNachkalk = True,
							 .AufrufStatistik = True,
							 .AufrufLager = True,
							 .AufrufInventur = True,
							 .AufrufBestellung = True,
							 .AufrufText = True,
							 .AufrufPlaner = True,
							 .AufrufABI = True,
							 .AufrufOP = True,
							 .AufrufCAD = True,
							 .AufrufTätigkeiten = True,
							 .AufrufKonfiguration = True,
							 .AufrufMitarbeiter = False,
							 .AufrufMitarbeiterEinsehen = True,
							 .AufrufFormulardesigner = True,
							 .ZusatzRecht1 = True,
							 .ZusatzRecht2 = True,
							 .ZusatzRecht3 = False,
							 .ZusatzRecht4 = False,
							 .ZusatzRecht5 = False,
							 .ZusatzRecht6 = False,
							 .ZusatzRecht7 = False,
							 .ZusatzRecht8 = False,
							 .ZusatzRecht9 = False,
							 .ZusatzRecht10 = False,
							 .AngelegtWer = "Neuer Benutzer",
							 .AngelegtWann = "10.07.2015",
							 .GeändertWer = "Pwd Leer",
							 .GeändertWann = "22.12.2015",
							 .Projektgruppe = "",
							 .MareonPN = "",
							 .TechnischerPlatz = True,
							 .ArtLeistAusFirmen = True
						})
						' Apart from Nummer, Passwd, Name and the Angelegt/Geändert fields, this
						' record differs from 108 only in Login, AufrufMitarbeiter and
						' AufrufMitarbeiterEinsehen, each inverted, so checks on these three flags
						' get both outcomes.
						.Add(New Velvelor_Passwd With {
							 .RecordNr = 2,
							 .Nummer = 107,
							 .Passwd = ")ˆ|À",
							 .Name = "107 Pwd Leer",
							 .Tel = "",
							 .Fax = "",
							 .Handy = "",
							 .eMail = "",
							 .Homepage = "",
							 .Abteilung1 = "",
							 .Abteilung2 = "",
							 .Abteilung3 = "",
							 .Kurzzeichen = "",
							 .FIBUKonto = "",
							 .SQLUser = "",
							 .SQLPasswd = "",
							 .BenutzEinf = True,
							 .AndereBenutzÄndern = True,
							 .FirmaEinf = True,
							 .FirmaLösch = True,
							 .KonfigÄndern = True,
							 .Login = False,
							 .Lohndaten = True,
							 .ArtLeistÄndern = True,
							 .AufrufFirmendaten = True,
							 .AufrufKunden = True,
							 .AufrufLieferanten = True,
							 .AufrufArchitekten = True,
							 .AufrufInteressenten = True,
							 .AufrufAdressen = True,
							 .AufrufArtikel = True,
							 .AufrufLeistungen = True,
							 .AufrufLV = True,
							 .AufrufSVSatz = True,
							 .AufrufStammdaten = True,
							 .AufrufProjekt = True,
							 .AufrufReparatur = True,
							 .AufrufNachkalk = True,
							 .AufrufStatistik = True,
							 .AufrufLager = True,
							 .AufrufInventur = True,
							 .AufrufBestellung = True,
							 .AufrufText = True,
							 .AufrufPlaner = True,
							 .AufrufABI = True,
							 .AufrufOP = True,
							 .AufrufCAD = True,
							 .AufrufTätigkeiten = True,
							 .AufrufKonfiguration = True,
							 .AufrufMitarbeiter = True,
							 .AufrufMitarbeiterEinsehen = False,
							 .AufrufFormulardesigner = True,
							 .ZusatzRecht1 = True,
							 .ZusatzRecht2 = True,
							 .ZusatzRecht3 = False,
							 .ZusatzRecht4 = False,
							 .ZusatzRecht5 = False,
							 .ZusatzRecht6 = False,
							 .ZusatzRecht7 = False,
							 .ZusatzRecht8 = False,
							 .ZusatzRecht9 = False,
							 .ZusatzRecht10 = False,
							 .AngelegtWer = "SQL 108 Pwd 108 F1-5",
							 .AngelegtWann = "01.08.2015",
							 .GeändertWer = "107 Pwd Leer",
							 .GeändertWann = "03.04.2016",
							 .Projektgruppe = "",
							 .MareonPN = "",
							 .TechnischerPlatz = True,
							 .ArtLeistAusFirmen = True
						})
					End With
				End If

				' The live list is returned, not a copy, and GetList hands out the same instance,
				' so callers that add or remove items change the mock table itself.
				Return _AllEntities
			End Get
		End Property

		''' <summary>
		''' Deletes a Velvelor_Passwd Entity by RecordNr in mock table
		''' </summary>
		''' <param name="pintRecordNr"></param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <remarks></remarks>
		Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements IVelvelor_PasswdRepository.Delete
			' Removes every record with this RecordNr, and no match is a silent no-op. No method
			' of the mock ever sets the error message.
			AllEntities.RemoveAll(Function(item) item.RecordNr = pintRecordNr)
		End Sub

		''' <summary>
		''' Gets a Velvelor_Passwd Entity by RecordNr from mock table
		''' </summary>
		''' <param name="pintRecordNr">RecordNr to search for</param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <returns>found entity or nothing</returns>
		''' <remarks></remarks>
		Public Function GetById(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Velvelor_Passwd Implements IVelvelor_PasswdRepository.GetById
			' Returns the first match or Nothing, and prefstrErrMsg is left as the caller passed
			' it.
			Return AllEntities.
							FirstOrDefault(Function(item) item.RecordNr = pintRecordNr)
		End Function
		''' <summary>
		''' Gets a Velvelor_Passwd Entity by Nummer from mock table
		''' </summary>
		''' <param name="pintNummer">Nummer to search for</param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <returns>found entity or nothing</returns>
		''' <remarks></remarks>
		Public Function GetByNummer(pintNummer As Integer, ByRef prefstrErrMsg As String) As Velvelor_Passwd Implements IVelvelor_PasswdRepository.GetByNummer
			' Only 108 and 107 exist until Insert adds more, and a duplicated Nummer resolves to
			' the earliest entry.
			Return AllEntities.
							FirstOrDefault(Function(item) item.Nummer = pintNummer)
		End Function

		''' <summary>
		''' Gets all Velvelor_Passwd Entities from mock table
		''' </summary>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <returns>list found Velvelor_Passwd Entities</returns>
		''' <remarks></remarks>
		Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Velvelor_Passwd) Implements IVelvelor_PasswdRepository.GetList
			Return AllEntities
		End Function

		''' <summary>
		''' Inserts a new Velvelor_Passwd Entity in mock table
		''' </summary>
		''' <param name="pEntity">the Entity to be inserted</param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <remarks></remarks>
		Public Sub Insert(pEntity As Velvelor_Passwd, ByRef prefstrErrMsg As String) Implements IVelvelor_PasswdRepository.Insert
			' Appended as given, with no RecordNr assigned and no duplicate Nummer or RecordNr
			' check, so later lookups return the earliest matching entry.
			AllEntities.
							Add(pEntity)
		End Sub

		''' <summary>
		''' Updates an existing Velvelor_Passwd Entity in mock table
		''' </summary>
		''' <param name="pEntity">the Entity to be updated</param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <remarks></remarks>
		Public Sub Update(pEntity As Velvelor_Passwd, ByRef prefstrErrMsg As String) Implements IVelvelor_PasswdRepository.Update
			Dim lintIndex = AllEntities.
								FindIndex(Function(item) item.RecordNr = pEntity.RecordNr)
			' An unknown RecordNr leaves the table unchanged and reports no error.
			If lintIndex >= 0 Then
				' The entry is replaced in place, so the record keeps its position in GetList.
				AllEntities(lintIndex) = pEntity.Copy
			End If
		End Sub

	End Class
End Namespace
