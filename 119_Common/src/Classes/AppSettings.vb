' A single application-wide settings store: every member is Shared, so the whole process reads and
' writes one set of values. Most members are plain slots that other code fills during startup,
' such as the license objects, data contexts, user data and FTP values. Three path setters
' normalize their input to end in exactly one backslash, and derived paths such as the data,
' document and archive folders build on them. The SQL connection values, the Outlook flag and the
' document path come from the ini file in VelvelorPfadServer on first use and are then cached.
' VelvelorPfadServer must therefore be set before any of those is read, and changing it later does
' not refresh values that were already read.
Imports Classes
Imports Calvario.AppLicenseCheck.Contract
Imports Common.DK.Classes
Imports Common.VB.Classes
Imports Common.VB.Classes.Basic_Info

Namespace Classes
	Public Class AppSettings

		''' <summary>
		''' Backing fields for the wrapped properties below; being Shared, each holds one value for
		''' the whole application.
		''' </summary>
		Private Shared _AppLicenseChecker As IAppLicenseChecker
		Private Shared _CodexAppProPhotoAppLizenziert As Boolean
		Private Shared _ComputerUserSettings As Common.VB.Interfaces.ISettings
		Private Shared _DokuMan As Dokumentenmanagement.API.IDokumentenmanagement
		Private Shared _Einstellungen As InfoCenterEinstellungen
		Private Shared _FirmenAdresse As Common.VB.Data.Entities.FirmenAdresse
		Private Shared _InfoCenterModule As List(Of DataObjectModul)
		Private Shared _InfoCenterStartPath As String
		Private Shared _IsRefreshOnly As Boolean
		'-- Selrevex Kundenummer und GUID
		Private Shared _KundeGUIDSelreVex As String
		Private Shared _KundeNrSelreVex As String
		Private Shared _Lizenzierung As LIC_Check_Interfaces.ILizenzierung
		Private Shared _LockingList As String
		Private Shared _RegKeyCode As String
		Private Shared _WeatherService As WeatherForecast.WeatherForecastService
		Private Shared _VelvelorClientName As String
		'SQL Verbindungsdaten
		Private Shared SQLPwd As String = ""
		Private Shared SQLServ As String = ""
		Private Shared SQLUser As String = ""
		Private Shared _DispPrjSBOnly As Boolean

		''' <summary>
		''' Plain shared slots that nothing in this class fills; AbwesenheitDataContext and
		''' OutlookDataContext share the Termine type but are separate slots, as are
		''' ProjekteDataContext and WartungenDataContext.
		''' </summary>
		Public Shared Property AbwesenheitDataContext() As Termine
		Public Shared Property AppLicenseChecker() As IAppLicenseChecker
			Get
				Return _AppLicenseChecker
			End Get
			Set(ByVal value As IAppLicenseChecker)
				_AppLicenseChecker = value
			End Set
		End Property



		Public Shared ReadOnly Property AppMailadresse As String
			Get
				Try
					' Reads the current user's registry on every access, with no caching; if the
					' subkey is absent, OpenSubKey returns Nothing and GetValue throws, which the
					' Catch turns into an empty string, while a missing value under an existing
					' key yields Nothing.
					Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Codex\Velvelor")
						Return key.GetValue("AppMail")
					End Using
				Catch ex As Exception
					Return ""
				End Try
			End Get
		End Property
		Public Shared Property AppsBilderDataContext() As ImportBilder
		Public Shared Property AppsDachDataContext() As AppProjekte
		Public Shared Property AppsDokusDataContext() As ImportDokus
		Public Shared Property AppsZeitenDataContext() As ImportZeiten
		''' <summary>
		''' Stays Nothing until BenutzeOutlook is first read; unlike the SQL fields, HasValue
		''' records that the ini was read, so even an empty result is cached.
		''' </summary>
		Private Shared _BenutzeOutlook As Boolean?
		Public Shared ReadOnly Property BenutzeOutlook As Boolean
			Get
				' Read from calsavex.ini once and cached, so VelvelorPfadServer must be set before the
				' first access.
				If Not _BenutzeOutlook.HasValue Then
					Dim val = IniFileHelper.ReadFromIni("Sonstiges", "BenutzeOutlook", "", VelvelorPfadServer & "calsavex.ini")
					' Any value other than exactly "0" turns Outlook use on, including a missing
					' entry that falls back to the empty default.
					_BenutzeOutlook = Not String.Equals(val, "0")
				End If
				Return _BenutzeOutlook.Value
			End Get
		End Property
		Public Shared Property CodexAppProPhotoAppLizenziert As Boolean
			Get
				Return _CodexAppProPhotoAppLizenziert
			End Get
			Set(ByVal Value As Boolean)
				_CodexAppProPhotoAppLizenziert = Value
			End Set
		End Property

		Public Shared Property ComputerUserSettings As Common.VB.Interfaces.ISettings
			Get
				Return _ComputerUserSettings
			End Get
			Set(ByVal value As Common.VB.Interfaces.ISettings)
				_ComputerUserSettings = value
			End Set
		End Property
		Public Shared Property ConnectionStringWebServer As String
		Public Shared Property ConnectionStringWebServerInfothek As String
		''' <summary>
		''' A single shared DataAccess instance is created when the class is first used; callers may
		''' replace it through the setter.
		''' </summary>
		Public Shared Property DataAccess As New Common.VB.Classes.DataAccess
		Public Shared Property DispPrjSBOnly As Boolean
			Get
				Return _DispPrjSBOnly
			End Get
			Set(ByVal value As Boolean)
				_DispPrjSBOnly = value
			End Set
		End Property
		Public Shared Property DokuMan As Dokumentenmanagement.API.IDokumentenmanagement
			Get
				Return _DokuMan
			End Get
			Set(ByVal pValue As Dokumentenmanagement.API.IDokumentenmanagement)
				_DokuMan = pValue
			End Set
		End Property
		Public Shared Property DruckDataContext() As Druck
		Public Shared Property Einstellungen As InfoCenterEinstellungen
			Get
				Return _Einstellungen
			End Get
			Set(ByVal value As InfoCenterEinstellungen)
				_Einstellungen = value
			End Set
		End Property

		Public Shared Property ErinnerungDataContext() As Erinnerungen
		Public Shared Property FirmenAdresse As Common.VB.Data.Entities.FirmenAdresse
			Get
				Return _FirmenAdresse
			End Get
			Set(ByVal value As Common.VB.Data.Entities.FirmenAdresse)
				_FirmenAdresse = value
			End Set
		End Property
		Public Shared Property FTPServer As String
		Public Shared Property FTPServerDirectory As String
		Public Shared Property FTPServerPassword As String
		Public Shared Property FTPServerUser As String
		Public Shared Property GeburtstageDataContext() As Geburtstage
		Public Shared Property GeneralDataContext() As GeneralData
		Public Shared Property InfoCenterModule As List(Of DataObjectModul)
			Get
				Return _InfoCenterModule
			End Get
			Set(ByVal Value As List(Of DataObjectModul))
				_InfoCenterModule = Value
			End Set

		End Property
		Public Shared Property InfoCenterStartPath As String
			Get
				Return _InfoCenterStartPath
			End Get
			Set(ByVal v As String)
				' Nothing becomes empty, all trailing backslashes are stripped and exactly one is
				' added back, so "C:\Info\\" and "C:\Info" both store "C:\Info\", while empty
				' input stays empty instead of becoming "\".
				Dim path As String = If(v, "").TrimEnd("\"c)
				If Not String.IsNullOrEmpty(path) Then
					path &= "\"
				End If
				_InfoCenterStartPath = path
			End Set
		End Property
		Public Shared Property IsRefreshOnly As Boolean
			Get
				Return _IsRefreshOnly
			End Get
			Set(ByVal value As Boolean)
				_IsRefreshOnly = value
			End Set
		End Property

		Public Shared Property KundeGUIDSelreVex As String
			Get
				Return _KundeGUIDSelreVex
			End Get
			Set(ByVal Value As String)
				_KundeGUIDSelreVex = Value
			End Set
		End Property
		Public Shared Property KundeNrSelreVex As String
			Get
				Return _KundeNrSelreVex
			End Get
			Set(ByVal Value As String)
				_KundeNrSelreVex = Value
			End Set
		End Property

		Public Shared Property Lizenzierung As LIC_Check_Interfaces.ILizenzierung
			Get
				Return _Lizenzierung
			End Get
			Set(ByVal value As LIC_Check_Interfaces.ILizenzierung)
				_Lizenzierung = value
			End Set
		End Property
		Public Shared Property LockingList As String
			Get
				Return _LockingList
			End Get
			Set(ByVal Value As String)
				_LockingList = Value
			End Set
		End Property

		Public Shared Property NewsletterDataContext() As NewsletterList
		Public Shared Property NewsletterDataVersionenContext() As NewsletterVersionen
		Public Shared Property OPDataContext() As Buchungen
		Public Shared Property OutlookDataContext() As Termine
		Public Shared Property ProjekteDataContext() As Projekte
		Public Shared Property RechPruefDataContext() As LieferantenBuchungen
		Public Shared Property RegKeyCode As String
			Get
				Return _RegKeyCode
			End Get
			Set(ByVal Value As String)
				_RegKeyCode = Value
			End Set
		End Property
		Public Shared ReadOnly Property ReportPfad As String
			Get

				' Rebuilt on every access from the reporting helper's temp path plus a backslash,
				' with nothing cached.
				Return Common.VB.Classes.Reporting.WinReportHelper.TempPath & "\"
			End Get
		End Property

		Public Shared ReadOnly Property SQLPassword() As String
			Get
				' Same read-once pattern as SQLServerName, using the key Version/SQLPasswort; the
				' value is returned as read, with no trimming.
				If SQLPwd.Length = 0 Then SQLPwd = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", VelvelorPfadServer & "calsavex.ini")
				Return SQLPwd
			End Get
		End Property
		Public Shared ReadOnly Property SQLServerName() As String
			Get
				' Cached after the first non-empty read; needs VelvelorPfadServer set beforehand.
				If SQLServ.Length = 0 Then
					SQLServ = IniFileHelper.ReadFromIni("Version", "SQLServer", "", VelvelorPfadServer & "calsavex.ini")
					' Strips one trailing backslash, so "SRV\INST\" is stored as "SRV\INST".
					If Microsoft.VisualBasic.Right(SQLServ, 1) = "\" Then SQLServ = Microsoft.VisualBasic.Left(SQLServ, SQLServ.Length - 1)
				End If
				Return SQLServ
			End Get
		End Property
		Public Shared ReadOnly Property SQLUserName() As String
			Get
				' Read once from Version/SQLUser, the same way as the password.
				If SQLUser.Length = 0 Then SQLUser = IniFileHelper.ReadFromIni("Version", "SQLUser", "", VelvelorPfadServer & "calsavex.ini")
				Return SQLUser
			End Get
		End Property
		Public Shared Property SystemTray As Boolean
		'aktueller User
		Public Shared Property UserNr As Integer
		Public Shared Property WartungenDataContext() As Projekte
		'Benutzerdaten (Anmeldedaten)
		Public Shared Property WDUserDisplayName As String
		Public Shared Property WDUserName As String
		Public Shared Property WDUsers As List(Of Common.VB.Data.Entities.VelvelorPasswd)
		'--- Weatherservice
		Public Shared Property WeatherService As WeatherForecast.WeatherForecastService
			Get
				Return _WeatherService
			End Get
			Set(ByVal value As WeatherForecast.WeatherForecastService)
				_WeatherService = value
			End Set
		End Property
		Public Shared Property WetterDataContext() As WetterInfos
		'winArchiv - Umlagerungspfad
		'---VelveLor
		Public Shared ReadOnly Property WinArchivPfad As String
			Get
				' Fails fast while the client path is unset, because otherwise the result would be
				' the bare relative path "..\WinArchiv\".
				If String.IsNullOrEmpty(VelvelorPfadClient) Then
					Throw New InvalidOperationException("Die Eigenschaft AppSettings.VelvelorPfadClient wurde nicht festgelegt!")
				End If


				' Goes one folder up from the client path, e.g. "C:\Velvelor\Client\" gives
				' "C:\Velvelor\Client\..\WinArchiv\".
				Return VelvelorPfadClient & "..\WinArchiv\"
			End Get
		End Property
		Public Shared Property VelvelorClientName As String
			Get
				Return _VelvelorClientName
			End Get
			Set(ByVal v As String)
				' Stores Nothing as an empty string, so the getter returns Nothing only before the
				' first set.
				_VelvelorClientName = If(v, "")
			End Set
		End Property
		Public Shared ReadOnly Property VelvelorDatenPath As String
			Get
				' Relies on VelvelorPfadServer already ending in "\", which its setter ensures.
				Return VelvelorPfadServer & "Daten\"
			End Get
		End Property
		Private Shared _VelvelorDokuPath As String
		Public Shared ReadOnly Property VelvelorDokuPath As String
			Get
				' This check runs on every access, even after the value is cached, so the getter
				' throws again whenever the server path is cleared.
				If String.IsNullOrEmpty(VelvelorPfadServer) Then
					Throw New InvalidOperationException("VelvelorPfadServer == ''")
				End If
				' Computed once and then cached, so a later change to VelvelorPfadServer has no
				' effect here; an ini entry "E:\Doku\\" gives "E:\Doku\", and with no entry and
				' server "D:\Srv\" the result is "D:\Srv\Dokumente\".
				If String.IsNullOrEmpty(_VelvelorDokuPath) Then
					Dim val = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", VelvelorPfadServer & "calsavex.ini")
					_VelvelorDokuPath = (If(Not String.IsNullOrEmpty(val), val.TrimEnd("\"c), VelvelorPfadServer & "Dokumente") & "\")
				End If
				Return _VelvelorDokuPath
			End Get
		End Property
		Private Shared _VelvelorPfadClient As String
		Public Shared Property VelvelorPfadClient As String
			Get
				Return _VelvelorPfadClient
			End Get
			Set(ByVal v As String)
				' Normalized the same way as InfoCenterStartPath; WinArchivPfad relies on the
				' trailing backslash this guarantees.
				Dim path As String = If(v, "").TrimEnd("\"c)
				If Not String.IsNullOrEmpty(path) Then
					path &= "\"
				End If
				_VelvelorPfadClient = path
			End Set
		End Property
		Private Shared _VelvelorPfadServer As String
		Public Shared Property VelvelorPfadServer As String
			Get
				Return _VelvelorPfadServer
			End Get
			Set(ByVal v As String)
				' Every ini lookup in this class appends the file name directly to this value,
				' which works only because of the backslash added here; cached ini values are not
				' reset, so set this before any of them is first read.
				Dim path As String = If(v, "").TrimEnd("\"c)
				If Not String.IsNullOrEmpty(path) Then
					path &= "\"
				End If
				_VelvelorPfadServer = path
			End Set
		End Property

	End Class
End Namespace
