' Builds the SQL for the Passwd table from the one column list DBColumns, caches each statement in
' a Static local, and runs it through the DataAccess of the connection given to the constructor.
' Reads go from GetById, GetByNummer or the public GetList into the private GetList, which appends
' a where clause to the cached select and lets DBSelect call CreateEntityFromDataReader for each
' row. Writes go through CreateParamsDictFromEntity, whose keys double as parameter names; Insert
' and Update drop RecordNr from the written columns, and Update adds it back only for its where
' clause. DBColumns, the reader mapping and the parameter dictionary must name the same columns,
' or the generated statements and their parameters no longer match.
Imports MeldaRo.Interfaces

Namespace Repositories
''' <summary>
''' Data access for the Passwd table of the Velvelor database. Every public method catches its own
''' exceptions and reports them through prefstrErrMsg, which is "" on success. A failure shows up as
''' Nothing, an empty list or no change.
''' </summary>
Public Class Velvelor_PasswdRepository
	Implements IVelvelor_PasswdRepository

#Region "Fields"

	''' <summary>
	''' Set once by the constructor and never replaced; every database call reaches it through DA.
	''' </summary>
	Private _DBConn As WDDBConnection

#End Region ' Fields

#Region "Constructor"

	''' <summary>
	''' The connection is stored without a check; a Nothing connection surfaces later as an error
	''' message from the first method that uses DA.
	''' </summary>
	Public Sub New(pWDDBConnection As WDDBConnection)

		_DBConn = pWDDBConnection

	End Sub

#End Region ' Constructor

#Region "Properties"

	Private ReadOnly Property DBConn As WDDBConnection
		Get
			Return _DBConn
		End Get
	End Property

	''' <summary>
	''' Returns Nothing when there is no connection, so Me.DA.GetTableName or Me.DA.DBSelect then
	''' throws inside the caller's Try and comes back as prefstrErrMsg.
	''' </summary>
	Private ReadOnly Property DA As Common.Classes.DataAccess
		Get
			If Not IsNothing(Me.DBConn) Then
				Return Me.DBConn.DataAccess
			End If

			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Shared, so the Static list is built on the first call and the same instance is returned to
	''' every caller afterwards; code that needs a changed list copies it first, as SQLInsertString
	''' and SQLUpdateString do with AddRange before Remove. The order here is the column order of
	''' the select and insert statements.
	''' </summary>
	Public Shared ReadOnly Property DBColumns() As List(Of String)
		Get
			Static strList As List(Of String) = Nothing

			If IsNothing(strList) Then

				strList = New List(Of String)
				With strList
					' RecordNr comes first; the insert and update statements remove it by name, so
					' the string must stay exactly "RecordNr".
					.Add("RecordNr")
					.Add("Nummer")
					.Add("Passwd")
					.Add("Name")
					.Add("Tel")
					.Add("Fax")
					.Add("Handy")
					.Add("eMail")
					.Add("Homepage")
					.Add("Abteilung1")
					.Add("Abteilung2")
					.Add("Abteilung3")
					.Add("Kurzzeichen")
					.Add("FIBUKonto")
					.Add("SQLUser")
					.Add("SQLPasswd")
					.Add("BenutzEinf")
					.Add("AndereBenutzÄndern")
					.Add("FirmaEinf")
					.Add("FirmaLösch")
					.Add("KonfigÄndern")
					.Add("Login")
					.Add("Lohndaten")
					.Add("ArtLeistÄndern")
					.Add("AufrufFirmendaten")
					.Add("AufrufKunden")
					.Add("AufrufLieferanten")
					.Add("AufrufArchitekten")
					.Add("AufrufInteressenten")
					.Add("AufrufAdressen")
					.Add("AufrufArtikel")
					.Add("AufrufLeistungen")
					.Add("AufrufLV")
					.Add("AufrufSVSatz")
					.Add("AufrufStammdaten")
					.Add("AufrufProjekt")
					.Add("AufrufReparatur")
					.Add("AufrufNachkalk")
					.Add("AufrufStatistik")
					.Add("AufrufLager")
					.Add("AufrufInventur")
					.Add("AufrufBestellung")
					.Add("AufrufText")
					.Add("AufrufPlaner")
					.Add("AufrufABI")
					.Add("AufrufOP")
					.Add("AufrufCAD")
					.Add("AufrufTätigkeiten")
					.Add("AufrufKonfiguration")
					.Add("AufrufMitarbeiter")
					.Add("AufrufMitarbeiterEinsehen")
					.Add("AufrufFormulardesigner")
					.Add("ZusatzRecht1")
					.Add("ZusatzRecht2")
					.Add("ZusatzRecht3")
					.Add("ZusatzRecht4")
					.Add("ZusatzRecht5")
					.Add("ZusatzRecht6")
					.Add("ZusatzRecht7")
					.Add("ZusatzRecht8")
					.Add("ZusatzRecht9")
					.Add("ZusatzRecht10")
					.Add("AngelegtWer")
					.Add("AngelegtWann")
					.Add("GeändertWer")
					.Add("GeändertWann")
					.Add("Projektgruppe")
					.Add("MareonPN")
					.Add("TechnischerPlatz")
					.Add("ArtLeistAusFirmen")
				End With
			End If

			Return strList
		End Get
	End Property

	''' <summary>
	''' Used both to resolve the table name through GetTableName and as the database argument of
	''' DBSelect and DBNonQuery.
	''' </summary>
	Public Shared ReadOnly Property DBName As String
		Get
			Return "Velvelor"
		End Get
	End Property

	''' <summary>
	''' Static in an instance property keeps one cached string per repository instance, built on
	''' first use with that instance's GetTableName result.
	''' </summary>
	Private ReadOnly Property SQLInsertString As String
		Get
			Static strSQL As String = ""

			If String.IsNullOrEmpty(strSQL) Then

				Dim strSB As New Text.StringBuilder
				Dim lstCols As New List(Of String)
				Dim lstParams As List(Of String)

				' Copied so that Remove does not alter the shared DBColumns list.
				lstCols.AddRange(Velvelor_PasswdRepository.DBColumns)
				lstCols.Remove("RecordNr")

				lstParams = New List(Of String)
				' Parameter names are the column names with spaces and hyphens turned into
				' underscores; no current column has either, so each parameter name equals its
				' column name and matches a key of CreateParamsDictFromEntity.
				lstCols.ForEach(Sub(col) lstParams.Add(col.Replace(" ", "_").Replace("-", "_")))

				strSB.Append("insert into " & Me.DA.GetTableName(Velvelor_PasswdRepository.DBName, Velvelor_PasswdRepository.TableName))
				' Brackets quote each column, giving " ([Nummer], [Passwd], ...,
				' [ArtLeistAusFirmen])" followed by " values (@Nummer, @Passwd, ...,
				' @ArtLeistAusFirmen)".
				strSB.Append(" ([" & String.Join("], [", lstCols) & "])")
				strSB.Append(" values (@" & String.Join(", @", lstParams) & ")")

				strSQL = strSB.ToString
			End If

			Return strSQL
		End Get
	End Property

	''' <summary>
	''' Each column is aliased with the table alias as a prefix. For example, Name becomes
	''' "VelvelorPasswd.[Name] as [VelvelorPasswdName]". CreateEntityFromDataReader reads by these
	''' aliases.
	''' </summary>
	Private ReadOnly Property SQLSelectString As String
		Get
			Static strSQL As String = ""

			' Per instance, as in SQLInsertString; an empty string means not yet built.
			If String.IsNullOrEmpty(strSQL) Then

				Dim strSB As New Text.StringBuilder

				strSB.Append("select ")
				Velvelor_PasswdRepository.DBColumns.ForEach(Sub(strCol) strSB.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], "))
				' Removes the ", " left after the last column, so the list ends with "... as
				' [VelvelorPasswdArtLeistAusFirmen]" before " from".
				strSB.Remove(strSB.Length - 2, 2)
				' The alias after "as" is what the where clauses of GetById and GetByNummer
				' qualify their columns with.
				strSB.Append(" from " & Me.DA.GetTableName(Velvelor_PasswdRepository.DBName, Velvelor_PasswdRepository.TableName) & " as " & Velvelor_PasswdRepository.TableAlias)

				strSQL = strSB.ToString
			End If

			Return strSQL
		End Get
	End Property

	Private ReadOnly Property SQLUpdateString As String
		Get
			Static strSQL As String = ""

			If String.IsNullOrEmpty(strSQL) Then

				Dim strSB As New Text.StringBuilder

				Dim lstCols As New List(Of String)
				lstCols.AddRange(Velvelor_PasswdRepository.DBColumns)
				' RecordNr is left out of the set list, so Update can never change a row's key.
				lstCols.Remove("RecordNr")

				strSB.Append("update " & Me.DA.GetTableName(Velvelor_PasswdRepository.DBName, Velvelor_PasswdRepository.TableName) & " set ")
				' Each column adds "[Name]=@Name, ", using the same underscore rule as the insert
				' parameters.
				lstCols.ForEach(Sub(strColName) strSB.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", "))

				' Drops the final ", " after the last assignment.
				strSB.Remove(strSB.Length - 2, 2)

				strSQL = strSB.ToString
			End If

			Return strSQL
		End Get
	End Property

	''' <summary>
	''' Up to six characters from each name. Here that gives "Velvelor" &amp; "Passwd" =
	''' "VelvelorPasswd". A name shorter than six characters is taken whole.
	''' </summary>
	Friend Shared ReadOnly Property TableAlias As String
		Get
			Return Left(Velvelor_PasswdRepository.DBName, 6) & Left(Velvelor_PasswdRepository.TableName, 6)
		End Get
	End Property

	Public Shared ReadOnly Property TableName As String
		Get
			Return "Passwd"
		End Get
	End Property

#End Region ' Properties

#Region "Methods"

#Region "Shared Methods"

	''' <summary>
	''' Shared so it can be passed to DBSelect as a callback that maps the current reader row; it
	''' reads by the aliased names from SQLSelectString, so a column listed here but missing from
	''' DBColumns is not in the result set and the read fails. Conversions go through
	''' DataAccess.CInt, CStr and CBool rather than direct casts.
	''' </summary>
	Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Entities.Velvelor_Passwd

		Dim objE As New Entities.Velvelor_Passwd
		With objE
			.RecordNr = Common.Classes.DataAccess.CInt(pDataReader.Item(TableAlias & "RecordNr"))
			.Nummer = Common.Classes.DataAccess.CInt(pDataReader.Item(TableAlias & "Nummer"))
			.Passwd = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Passwd"))
			.Name = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Name"))
			.Tel = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Tel"))
			.Fax = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Fax"))
			.Handy = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Handy"))
			.eMail = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "eMail"))
			.Homepage = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Homepage"))
			.Abteilung1 = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Abteilung1"))
			.Abteilung2 = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Abteilung2"))
			.Abteilung3 = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Abteilung3"))
			.Kurzzeichen = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Kurzzeichen"))
			.FIBUKonto = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "FIBUKonto"))
			.SQLUser = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "SQLUser"))
			.SQLPasswd = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "SQLPasswd"))
			.BenutzEinf = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "BenutzEinf"))
			.AndereBenutzÄndern = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AndereBenutzÄndern"))
			.FirmaEinf = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "FirmaEinf"))
			.FirmaLösch = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "FirmaLösch"))
			.KonfigÄndern = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "KonfigÄndern"))
			.Login = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "Login"))
			.Lohndaten = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "Lohndaten"))
			.ArtLeistÄndern = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ArtLeistÄndern"))
			.AufrufFirmendaten = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufFirmendaten"))
			.AufrufKunden = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufKunden"))
			.AufrufLieferanten = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufLieferanten"))
			.AufrufArchitekten = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufArchitekten"))
			.AufrufInteressenten = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufInteressenten"))
			.AufrufAdressen = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufAdressen"))
			.AufrufArtikel = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufArtikel"))
			.AufrufLeistungen = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufLeistungen"))
			.AufrufLV = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufLV"))
			.AufrufSVSatz = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufSVSatz"))
			.AufrufStammdaten = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufStammdaten"))
			.AufrufProjekt = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufProjekt"))
			.AufrufReparatur = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufReparatur"))
			.AufrufNachkalk = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufNachkalk"))
			.AufrufStatistik = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufStatistik"))
			.AufrufLager = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufLager"))
			.AufrufInventur = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufInventur"))
			.AufrufBestellung = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufBestellung"))
			.AufrufText = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufText"))
			.AufrufPlaner = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufPlaner"))
			.AufrufABI = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufABI"))
			.AufrufOP = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufOP"))
			.AufrufCAD = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufCAD"))
			.AufrufTätigkeiten = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufTätigkeiten"))
			.AufrufKonfiguration = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufKonfiguration"))
			.AufrufMitarbeiter = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufMitarbeiter"))
			.AufrufMitarbeiterEinsehen = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufMitarbeiterEinsehen"))
			.AufrufFormulardesigner = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "AufrufFormulardesigner"))
			.ZusatzRecht1 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht1"))
			.ZusatzRecht2 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht2"))
			.ZusatzRecht3 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht3"))
			.ZusatzRecht4 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht4"))
			.ZusatzRecht5 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht5"))
			.ZusatzRecht6 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht6"))
			.ZusatzRecht7 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht7"))
			.ZusatzRecht8 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht8"))
			.ZusatzRecht9 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht9"))
			.ZusatzRecht10 = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ZusatzRecht10"))
			.AngelegtWer = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "AngelegtWer"))
			.AngelegtWann = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "AngelegtWann"))
			.GeändertWer = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "GeändertWer"))
			.GeändertWann = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "GeändertWann"))
			.Projektgruppe = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "Projektgruppe"))
			.MareonPN = Common.Classes.DataAccess.CStr(pDataReader.Item(TableAlias & "MareonPN"))
			.TechnischerPlatz = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "TechnischerPlatz"))
			.ArtLeistAusFirmen = Common.Classes.DataAccess.CBool(pDataReader.Item(TableAlias & "ArtLeistAusFirmen"))
		End With

		Return objE

	End Function

#End Region ' Shared Methods

	''' <summary>
	''' Keys are the plain column names, which are also the parameter names built in SQLInsertString
	''' and SQLUpdateString. Dictionary.Add throws on a repeated key, so each column may appear only
	''' once. RecordNr is included here and removed again by Insert and Update.
	''' </summary>
	Private Function CreateParamsDictFromEntity(pEntity As Entities.Velvelor_Passwd) As Dictionary(Of String, Object)

		Dim dicParams As New Dictionary(Of String, Object)
		With dicParams
			.Add("RecordNr", pEntity.RecordNr)
			.Add("Nummer", pEntity.Nummer)
			.Add("Passwd", pEntity.Passwd)
			.Add("Name", pEntity.Name)
			.Add("Tel", pEntity.Tel)
			.Add("Fax", pEntity.Fax)
			.Add("Handy", pEntity.Handy)
			.Add("eMail", pEntity.eMail)
			.Add("Homepage", pEntity.Homepage)
			.Add("Abteilung1", pEntity.Abteilung1)
			.Add("Abteilung2", pEntity.Abteilung2)
			.Add("Abteilung3", pEntity.Abteilung3)
			.Add("Kurzzeichen", pEntity.Kurzzeichen)
			.Add("FIBUKonto", pEntity.FIBUKonto)
			.Add("SQLUser", pEntity.SQLUser)
			.Add("SQLPasswd", pEntity.SQLPasswd)
			.Add("BenutzEinf", pEntity.BenutzEinf)
			.Add("AndereBenutzÄndern", pEntity.AndereBenutzÄndern)
			.Add("FirmaEinf", pEntity.FirmaEinf)
			.Add("FirmaLösch", pEntity.FirmaLösch)
			.Add("KonfigÄndern", pEntity.KonfigÄndern)
			.Add("Login", pEntity.Login)
			.Add("Lohndaten", pEntity.Lohndaten)
			.Add("ArtLeistÄndern", pEntity.ArtLeistÄndern)
			.Add("AufrufFirmendaten", pEntity.AufrufFirmendaten)
			.Add("AufrufKunden", pEntity.AufrufKunden)
			.Add("AufrufLieferanten", pEntity.AufrufLieferanten)
			.Add("AufrufArchitekten", pEntity.AufrufArchitekten)
			.Add("AufrufInteressenten", pEntity.AufrufInteressenten)
			.Add("AufrufAdressen", pEntity.AufrufAdressen)
			.Add("AufrufArtikel", pEntity.AufrufArtikel)
			.Add("AufrufLeistungen", pEntity.AufrufLeistungen)
			.Add("AufrufLV", pEntity.AufrufLV)
			.Add("AufrufSVSatz", pEntity.AufrufSVSatz)
			.Add("AufrufStammdaten", pEntity.AufrufStammdaten)
			.Add("AufrufProjekt", pEntity.AufrufProjekt)
			.Add("AufrufReparatur", pEntity.AufrufReparatur)
			.Add("AufrufNachkalk", pEntity.AufrufNachkalk)
			.Add("AufrufStatistik", pEntity.AufrufStatistik)
			.Add("AufrufLager", pEntity.AufrufLager)
			.Add("AufrufInventur", pEntity.AufrufInventur)
			.Add("AufrufBestellung", pEntity.AufrufBestellung)
			.Add("AufrufText", pEntity.AufrufText)
			.Add("AufrufPlaner", pEntity.AufrufPlaner)
			.Add("AufrufABI", pEntity.AufrufABI)
			.Add("AufrufOP", pEntity.AufrufOP)
			.Add("AufrufCAD", pEntity.AufrufCAD)
			.Add("AufrufTätigkeiten", pEntity.AufrufTätigkeiten)
			.Add("AufrufKonfiguration", pEntity.AufrufKonfiguration)
			.Add("AufrufMitarbeiter", pEntity.AufrufMitarbeiter)
			.Add("AufrufMitarbeiterEinsehen", pEntity.AufrufMitarbeiterEinsehen)
			.Add("AufrufFormulardesigner", pEntity.AufrufFormulardesigner)
			.Add("ZusatzRecht1", pEntity.ZusatzRecht1)
			.Add("ZusatzRecht2", pEntity.ZusatzRecht2)
			.Add("ZusatzRecht3", pEntity.ZusatzRecht3)
			.Add("ZusatzRecht4", pEntity.ZusatzRecht4)
			.Add("ZusatzRecht5", pEntity.ZusatzRecht5)
			.Add("ZusatzRecht6", pEntity.ZusatzRecht6)
			.Add("ZusatzRecht7", pEntity.ZusatzRecht7)
			.Add("ZusatzRecht8", pEntity.ZusatzRecht8)
			.Add("ZusatzRecht9", pEntity.ZusatzRecht9)
			.Add("ZusatzRecht10", pEntity.ZusatzRecht10)
			.Add("AngelegtWer", pEntity.AngelegtWer)
			.Add("AngelegtWann", pEntity.AngelegtWann)
			.Add("GeändertWer", pEntity.GeändertWer)
			.Add("GeändertWann", pEntity.GeändertWann)
			.Add("Projektgruppe", pEntity.Projektgruppe)
			.Add("MareonPN", pEntity.MareonPN)
			.Add("TechnischerPlatz", pEntity.TechnischerPlatz)
			.Add("ArtLeistAusFirmen", pEntity.ArtLeistAusFirmen)
		End With

		Return dicParams

	End Function

	Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements IVelvelor_PasswdRepository.Delete

		' Reset first so that "" afterwards means the delete ran without an exception.
		prefstrErrMsg = ""

		Try
			' Uses the table name without the select alias, so the column in the where clause
			' stays unqualified. A number that matches no row deletes nothing and reports no
			' error, since the DBNonQuery result is not checked.
			Dim strSQL As String = "delete from " & Me.DA.GetTableName(Me.DBName, Me.TableName) &
								   " where [RecordNr] = @RecordNr"

			Dim dicParams As New Dictionary(Of String, Object)
			dicParams.Add("RecordNr", pintRecordNr)

			Me.DA.DBNonQuery(Me.DBName, strSQL, dicParams)

		Catch ex As Exception
			prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
		End Try

	End Sub

	Public Function GetById(pintRecordNr As Integer,
							ByRef prefstrErrMsg As String) As Entities.Velvelor_Passwd Implements IVelvelor_PasswdRepository.GetById

		Dim objE As Entities.Velvelor_Passwd = Nothing
		prefstrErrMsg = ""
		Try

			' Qualified with TableAlias because the cached select names the table "as
			' VelvelorPasswd".
			Dim strAddSQL As String = "where " & Me.TableAlias & ".[RecordNr] = @RecordNr"
			Dim dicParams As New Dictionary(Of String, Object)
			dicParams.Add("RecordNr", pintRecordNr)

			Dim lstE As List(Of Entities.Velvelor_Passwd)
			' GetList sets prefstrErrMsg itself; when it fails it returns an empty list, so objE
			' stays Nothing and the message passes through.
			lstE = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)

			' The select has no order by, so if several rows matched, the one returned would be
			' whichever the database yields first.
			If lstE.Count > 0 Then
				objE = lstE.Item(0)
			End If

		Catch ex As Exception
			prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
		End Try

		Return objE

	End Function

	Public Function GetByNummer(
			pintNummer As Integer,
			ByRef prefstrErrMsg As String) As Entities.Velvelor_Passwd Implements IVelvelor_PasswdRepository.GetByNummer

		Dim objE As Entities.Velvelor_Passwd = Nothing
		prefstrErrMsg = ""

		Try

			' In SQL, NULL = 0 is not true, so 0 also matches NULL explicitly. For 0 the text is
			' "where (VelvelorPasswd.[Nummer] = @Nummer or VelvelorPasswd.[Nummer] is null)". For 5 it
			' is "where (VelvelorPasswd.[Nummer] = @Nummer)".
			Dim strAddSQL As String = "where (" & Me.TableAlias & ".[Nummer] = @Nummer" &
									  If(pintNummer = 0,
									  " or " & Me.TableAlias & ".[Nummer] is null)",
									  ")")

			' The parameter is bound in both cases; for 0 it still matches rows that hold 0.
			Dim dicParams As New Dictionary(Of String, Object)
			dicParams.Add("Nummer", pintNummer)

			Dim lstE As List(Of Entities.Velvelor_Passwd)
			lstE = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)

			' Nummer is not the key, so several rows may match; only the first returned one is
			' kept.
			If lstE.Count > 0 Then
				objE = lstE.Item(0)
			End If

		Catch ex As Exception
			prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
		End Try

		Return objE

	End Function

	''' <summary>
	''' pstrAddSQL becomes part of the SQL text after a single space, so callers pass a complete
	''' clause such as "where ..." and supply any values through pdicParams; an empty string selects
	''' every row.
	''' </summary>
	Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.Velvelor_Passwd)

		Dim lstEntities As New List(Of Entities.Velvelor_Passwd)
		prefstrErrMsg = ""

		Try
			' For GetById this gives "select ... from <table> as VelvelorPasswd where
			' VelvelorPasswd.[RecordNr] = @RecordNr".
			Dim strSQL As String = Me.SQLSelectString & " " & pstrAddSQL
			' If the result is not a List(Of Object), CType throws and the empty list is returned
			' with the message. OfType drops any item that is not a Velvelor_Passwd, including
			' Nothing.
			lstEntities = CType(Me.DA.DBSelect(Me.DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader), List(Of Object)).OfType(Of Entities.Velvelor_Passwd).ToList
		Catch ex As Exception
			prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
		End Try

		Return lstEntities

	End Function

	Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Velvelor_Passwd) Implements IVelvelor_PasswdRepository.GetList

		Dim lstEntities As List(Of Entities.Velvelor_Passwd)
		' An empty clause and no parameters read the whole table.
		lstEntities = Me.GetList("", Nothing, prefstrErrMsg)

		Return lstEntities

	End Function

	Public Sub Insert(pEntity As Entities.Velvelor_Passwd, ByRef prefstrErrMsg As String) Implements IVelvelor_PasswdRepository.Insert

		prefstrErrMsg = ""

		Try

			' The insert text names every column except RecordNr, so the entity's RecordNr plays
			' no part and is not refreshed after the insert.
			Dim strSQL As String = Me.SQLInsertString
			Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
			' Removed so that the parameters match the values list one for one.
			dicParams.Remove("RecordNr")

			Me.DA.DBNonQuery(Me.DBName, strSQL, dicParams)

		Catch ex As Exception
			prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
		End Try

	End Sub

	Public Sub Update(pEntity As Entities.Velvelor_Passwd, ByRef prefstrErrMsg As String) Implements IVelvelor_PasswdRepository.Update

		prefstrErrMsg = ""
		Try
			Dim dicUpdateParams As Dictionary(Of String, Object)
			' The key condition is appended to the cached set list at each call rather than stored
			' in the cache.
			Dim strSQL As String = Me.SQLUpdateString & " where [RecordNr] = @RecordNr"
			Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
			' RecordNr is taken out and added back below, so the copy holds the set parameters
			' first and @RecordNr last, used only by the where clause.
			dicParams.Remove("RecordNr")

			dicUpdateParams = New Dictionary(Of String, Object)
			dicParams.ToList.ForEach(Sub(kvp) dicUpdateParams.Add(kvp.Key, kvp.Value))

			dicUpdateParams.Add("RecordNr", pEntity.RecordNr)

			' A RecordNr that matches no row changes nothing and reports no error, since the
			' DBNonQuery result is not checked.
			Me.DA.DBNonQuery(Me.DBName, strSQL, dicUpdateParams)
		Catch ex As Exception
			prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
		End Try

	End Sub

#End Region ' Methods

End Class
End Namespace
