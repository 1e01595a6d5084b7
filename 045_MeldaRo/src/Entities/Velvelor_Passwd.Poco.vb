' Holds one row of the Passwd table as plain settable properties: two integers, text fields for
' contact, login, department and audit data, and a long run of Boolean flags.
' Velvelor_PasswdRepository builds instances from query rows in CreateEntityFromDataReader and
' turns them back into SQL parameters in CreateParamsDictFromEntity, so a property added here must
' also be added to DBColumns and to both of those methods.
Namespace Entities
''' <summary>
''' One record of the Passwd table. Each property has the same name as its column in
''' Velvelor_PasswdRepository.DBColumns, and that repository fills and reads them. The class itself
''' does no checks or conversions.
''' </summary>
Public Class Velvelor_Passwd

#Region "Properties"

	''' <summary>
	''' Key column: GetById, Update and Delete match rows on it, while Insert drops it from the
	''' statement, so a value set here before Insert is not written and is not filled in afterwards.
	''' </summary>
	Public Overloads Property RecordNr As Integer
	''' <summary>
	''' GetByNummer treats 0 specially: a search for 0 also returns rows whose Nummer is NULL.
	''' </summary>
	Public Property Nummer() As Integer
	''' <summary>
	''' Passwd and SQLPasswd are read and written as plain strings; neither this class nor the
	''' repository transforms them on the way.
	''' </summary>
	Public Property Passwd() As String
	Public Property Name() As String
	Public Property Tel() As String
	Public Property Fax() As String
	Public Property Handy() As String
	Public Property eMail() As String
	Public Property Homepage() As String
	Public Property Abteilung1() As String
	Public Property Abteilung2() As String
	Public Property Abteilung3() As String
	Public Property Kurzzeichen() As String
	Public Property FIBUKonto() As String
	Public Property SQLUser() As String
	Public Property SQLPasswd() As String
	''' <summary>
	''' Every Boolean property is read through DataAccess.CBool and written back as a Boolean
	''' parameter.
	''' </summary>
	Public Property BenutzEinf() As Boolean
	Public Property AndereBenutzÄndern() As Boolean
	Public Property FirmaEinf() As Boolean
	Public Property FirmaLösch() As Boolean
	Public Property KonfigÄndern() As Boolean
	Public Property Login() As Boolean
	Public Property Lohndaten() As Boolean
	Public Property ArtLeistÄndern() As Boolean
	Public Property AufrufFirmendaten() As Boolean
	Public Property AufrufKunden() As Boolean
	Public Property AufrufLieferanten() As Boolean
	Public Property AufrufArchitekten() As Boolean
	Public Property AufrufInteressenten() As Boolean
	Public Property AufrufAdressen() As Boolean
	Public Property AufrufArtikel() As Boolean
	Public Property AufrufLeistungen() As Boolean
	Public Property AufrufLV() As Boolean
	Public Property AufrufSVSatz() As Boolean
	Public Property AufrufStammdaten() As Boolean
	Public Property AufrufProjekt() As Boolean
	Public Property AufrufReparatur() As Boolean
	Public Property AufrufNachkalk() As Boolean
	Public Property AufrufStatistik() As Boolean
	Public Property AufrufLager() As Boolean
	Public Property AufrufInventur() As Boolean
	Public Property AufrufBestellung() As Boolean
	Public Property AufrufText() As Boolean
	Public Property AufrufPlaner() As Boolean
	Public Property AufrufABI() As Boolean
	Public Property AufrufOP() As Boolean
	Public Property AufrufCAD() As Boolean
	Public Property AufrufTätigkeiten() As Boolean
	Public Property AufrufKonfiguration() As Boolean
	Public Property AufrufMitarbeiter() As Boolean
	Public Property AufrufMitarbeiterEinsehen() As Boolean
	Public Property AufrufFormulardesigner() As Boolean
	Public Property ZusatzRecht1() As Boolean
	Public Property ZusatzRecht2() As Boolean
	Public Property ZusatzRecht3() As Boolean
	Public Property ZusatzRecht4() As Boolean
	Public Property ZusatzRecht5() As Boolean
	Public Property ZusatzRecht6() As Boolean
	Public Property ZusatzRecht7() As Boolean
	Public Property ZusatzRecht8() As Boolean
	Public Property ZusatzRecht9() As Boolean
	Public Property ZusatzRecht10() As Boolean
	Public Property AngelegtWer() As String
	''' <summary>
	''' AngelegtWann and GeändertWann are strings, not dates; they pass through DataAccess.CStr
	''' without being parsed.
	''' </summary>
	Public Property AngelegtWann() As String
	Public Property GeändertWer() As String
	Public Property GeändertWann() As String
	Public Property Projektgruppe() As String
	Public Property MareonPN() As String
	Public Property TechnischerPlatz() As Boolean
	Public Property ArtLeistAusFirmen() As Boolean

#End Region ' Properties

End Class
End Namespace
