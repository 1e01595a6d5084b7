Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports Common.VB.Classes
Imports Common.VB.Data.Repositories
Imports Common.VB.Interfaces
Imports Common.VB.UserControls

Namespace SuchMasken.Classes
''' <summary>
''' Shared logic for opening a search mask. It handles settings transfer between the standard
''' profile, the Velvelor database and the per-program Global database, plus saving the layout as the
''' default.
''' </summary>
Public MustInherit Class SuchMaskeBase
	
	''' <summary>
	''' Shared default profile. Every opening copies from it, and Ctrl+F5 copies the current user's
	''' layout into it.
	''' </summary>
	Private Const StandardUserID As String = "@codex@\Standard"
    
    Private Shared _ComputerUser As String = ""
    ''' <summary>
    ''' Built once per process as "HOST\name" and shared by all instances.
    ''' </summary>
    Protected Shared ReadOnly Property ComputerUser As String
		Get
            If String.IsNullOrEmpty(_ComputerUser) Then
                _ComputerUser = System.Environment.MachineName & "\" & System.Environment.UserName
            End If

            Return _ComputerUser
		End Get
	End Property

	Private _DA As DataAccess = Nothing
	Protected ReadOnly Property DA As DataAccess
		Get
			' Created once but reconfigured from Einstellungen on every read. An empty Server
			' selects Access, otherwise SQL.
			If IsNothing(_DA) Then _DA = New DataAccess

			_DA.DatabasePath = _Einstellungen.DatabasePath
			_DA.FirmenNr = _Einstellungen.FirmenNr
			_DA.Password = _Einstellungen.SQLPassword
			_DA.Server = _Einstellungen.SQLServer
			_DA.DBType = If(String.IsNullOrEmpty(_DA.Server), DataAccess.EnumDBType.Access, DataAccess.EnumDBType.SQL)
			_DA.User = _Einstellungen.SQLUser

			Return _DA
		End Get
	End Property

	Private _Einstellungen As SuchMaskenEinstellungen
	Protected ReadOnly Property Einstellungen As SuchMaskenEinstellungen
		Get
			Return _Einstellungen
		End Get
	End Property

	Protected _LastError As String = String.Empty
	Public ReadOnly Property LastError As String
		Get
			Return _LastError
		End Get
	End Property

	''' <summary>
	''' Reset before each ShowDialog, set by Ctrl+F5, and acted on only after the window closes.
	''' </summary>
	Private _SaveDefaultSettings As Boolean = False

	'Treatment of a situation, when the user presses Ctrl+F5 (Save default settings)
	Private Sub Evt_FindList_KeyDown(sender As Object, e As KeyEventArgs)
		Try
			Dim window As Window

			' A sender that is not a Window throws here, and the error is shown rather than
			' propagated.
			window = CType(sender, Window)

			Select Case e.Key
				Case Key.F5
					' Bitwise test, so Ctrl+Shift+F5 also qualifies.
					If (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then
						If DialogService.Instance.ShowMsg("Möchten Sie die Einstellungen dieses Fensters als Standard für alle Benutzer festlegen?", "Standard-Einstellungen festlegen", MsgButton.OKCancel, MsgImage.Question, MsgResult.None) = MsgResult.OK Then
							DialogService.Instance.ShowMsg("Die Standard-Einstellungen werden beim Schließen des Such-Fensters gespeichert.", "Hinweis", MsgButton.OK, MsgImage.Information, MsgResult.None)
							' Deferred so SaveSettings writes the layout as it is at closing
							' before it is copied to the standard profile.
							_SaveDefaultSettings = True
						End If
					End If
			End Select
		Catch ex As Exception
			DialogService.Instance.ShowErr(ex)
		End Try
	End Sub

	' Remove Minimize button from window
	Private Sub Evt_FindList_Loaded(sender As Object, e As RoutedEventArgs)
		Try
			WindowHelper.DisableMinimizeButton(CType(sender, Window))
		Catch ex As Exception
			DialogService.Instance.ShowErr(ex)
		End Try
	End Sub

	''' <summary>
	''' Jede Klasse die von SuchMaskeBase geerbt wird benötigt die SuchMaskenEinstellungen (immer die gleichen)
	''' Sollte im Konstruktor der Ableitenden Klasse weitergegeben werden oder ausgelesen werden
	''' </summary>
	Public Sub New(ByVal pEinstellungen As SuchMaskenEinstellungen)
		_Einstellungen = pEinstellungen
    End Sub

	''' <summary>
	''' Ermöglicht z.B. Komponentenanzeige innerhalb der Suchmaske ein/aus
	''' </summary>
	''' <param name="pDataContext"></param>
	''' <param name="pintBenutzerNr"></param>
	''' <remarks></remarks>
	Protected Overridable Sub BeforeShowDialogHook(ByVal pDataContext As FindListUserControl.IFindListViewModel, ByVal pintBenutzerNr As Integer)
    End Sub

	''' <summary>
	''' Unknown enum values return String.Empty.
	''' </summary>
	Public Shared Function GetDBName(ByVal penuSettingsDB As EnumSettingsDB) As String
		Select Case penuSettingsDB
			Case EnumSettingsDB.PhotoAppSychro
				Return "XPASGlobal"
			Case EnumSettingsDB.WinArchiv
				Return "XARCHIVGlobal"
			Case EnumSettingsDB.WinBZP
				Return "XBZPGlobal"
			Case EnumSettingsDB.Velvelor
				Return "XVELVELORGlobal"
			Case EnumSettingsDB.WinPlaner
				Return "XPLANERGlobal"
			Case EnumSettingsDB.WinTelefonie
				Return "XTELEFONIEPLUSGlobal"
			Case EnumSettingsDB.OP
				Return "XOPGlobal"
			Case EnumSettingsDB.WinArchivDMS
				Return "XWinArchivDMSGlobal"
			Case Else
				Return String.Empty
		End Select
	End Function

	''' <summary>
	''' Zentralisierung öffnen der Suchmaske
	''' - Oberflächeneinstellungen werden initialisiert
	''' - Suchmaske wird angezeigt in Abhängigkeit von pDataContext + pstrTelerikTheme
	''' - Nach dem Schließen der Suchmaske werden Ergebnis + Oberflächeneinstellungen gespeichert (siehe IFindListViewModel unter Common.VB UserControls) 
	''' </summary>
    ''' <param name="pintHwndParent"></param>
    ''' <param name="pDataContext"></param>
    ''' <param name="pstrInfotext"></param>
    ''' <param name="pstrTelerikTheme"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ShowSuchMaske(ByVal pintHwndParent As Integer, ByVal pDataContext As FindListUserControl.IFindListViewModel, ByVal pstrInfotext As String,
									 ByVal pstrTelerikTheme As String, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As List(Of Object)
		Dim userDBSettings As UserDBSettings
		Dim boExist As Boolean
		Dim einstellungRepo As EinstellungRepository
		Dim find As Common.VB.Dialogs.FindList
		Dim lisExcludeAssemblies As List(Of String)

        ' Settings must be a UserDBSettings, otherwise the cast throws.
        userDBSettings = CType(pDataContext.Settings, UserDBSettings)
		einstellungRepo = New EinstellungRepository(DA, userDBSettings.DBName)

		'-----------------------------------------------------------
		' Standard-Einstellungen nach (xxx.xxx\StandardUserID) transferieren (VOR der Selektion des aktuellen Benutzerprofils)
		EinstellungRepository.TransferUserSettings(StandardUserID, userDBSettings.UserID, StandardUserID, prefstrErrMsg, pDataContext.StorageKey, True, einstellungRepo, einstellungRepo)
		' The standard profile is transferred before the user's own profile is loaded. Any error
		' returns an empty list without showing the window.
		If Not String.IsNullOrEmpty(prefstrErrMsg) Then
			Return New List(Of Object) ' return empty list
		End If

		'---------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
		'Einstellungen der Benutzer in ClassicVelvelor für XXXGlobal übernehmen, falls bei XXXGlobal noch keine User-Eigenschaften vorliegen (noch nicht im neuen System mit XXXGlobal gearbeitet wurde)
		If Not String.Equals(userDBSettings.DBName, GetDBName(EnumSettingsDB.Velvelor)) Then
			' Only for non-Velvelor databases: if the user has nothing stored under this key yet,
			' their settings are copied once from the Velvelor database.
			boExist = einstellungRepo.GetUserSettingsExist(userDBSettings.UserID, prefstrErrMsg, pDataContext.StorageKey)
			If Not String.IsNullOrEmpty(prefstrErrMsg) Then
				Return New List(Of Object) ' IMMER leere Liste bei Fehler!!!
			End If


			If Not boExist Then
				' Kopiere Einstellungen des Benutzers aus ClassicVelvelor nach XXXGlobal für den gleichen Benutzer!
				Dim einstellungRepoVelvelor As New EinstellungRepository(DA, GetDBName(EnumSettingsDB.Velvelor))
				Dim einstellungRepoWinXXXGlobal As EinstellungRepository = einstellungRepo
				EinstellungRepository.TransferUserSettings(userDBSettings.UserID, userDBSettings.UserID, userDBSettings.UserID, prefstrErrMsg, pDataContext.StorageKey, False, einstellungRepoVelvelor, einstellungRepoWinXXXGlobal)
				If Not String.IsNullOrEmpty(prefstrErrMsg) Then
					Return New List(Of Object) ' IMMER leere Liste bei Fehler!!!
				End If
			End If
		End If

		'------------------------------------------------------------------------------------------------------
		'Einstellungen der Suche auslesen (falls nicht schon bereits vorhanden durch die Standard-Einstellungen)
		If Not String.IsNullOrEmpty(pDataContext.StorageKey) Then
			' Loaded only after the transfers above, so it reads what they wrote. Without a
			' StorageKey nothing is loaded or saved.
			pDataContext.LoadSettings()
		End If
		find = New Common.VB.Dialogs.FindList
        '-------------------------------------------------------------------------
        ' Erzeuge Verknüpfung der XAML-, RTF-, DOCX-, PDF-, HTML- und TXT-Formatierungs-Klassen mit der Basisklasse (RadCompositionInitializer.Catalog)
        Telerik.Windows.Documents.UI.Extensibility.RadCompositionInitializer.Catalog =
			New System.ComponentModel.Composition.Hosting.TypeCatalog(GetType(Telerik.Windows.Documents.FormatProviders.Xaml.XamlFormatProvider),
												GetType(Telerik.Windows.Documents.FormatProviders.Rtf.RtfFormatProvider),
												GetType(Telerik.Windows.Documents.FormatProviders.OpenXml.Docx.DocxFormatProvider),
												GetType(Telerik.Windows.Documents.FormatProviders.Pdf.PdfFormatProvider),
												GetType(Telerik.Windows.Documents.FormatProviders.Html.HtmlFormatProvider),
												GetType(Telerik.Windows.Documents.FormatProviders.Txt.TxtFormatProvider))

		'-------------------------------------------------------------------------
        ' Vorbereitung für die Themes
        lisExcludeAssemblies = New List(Of String) From {"System.Windows",
            "Telerik.Windows.Controls", "Telerik.Windows.Controls.Input", "Telerik.Windows.Controls.GridView", "Telerik.Windows.Controls.Navigation",
            "Telerik.Windows.Documents"}
        ' Applies the theme to this window's resources only, skipping the listed assemblies.
        TelerikThemeHelper.SetTheme(find.Resources, pstrTelerikTheme, lisExcludeAssemblies)

        Dim dictResources As Collections.ObjectModel.Collection(Of ResourceDictionary)

        'Add merged ResourceDictionary for the specific search mask
        dictResources = find.Resources.MergedDictionaries
		Dim vmName As String = pDataContext.GetType.Name
		' The view model type name must contain "ViewModel", otherwise Left receives -1 and
		' throws. "ArtikelLeistungsSucheErweitertViewModel" loads
		' "ArtikelLeistungsSucheErweitertDataTemplates.xaml".
		Dim strPrefix As String = Left(vmName, vmName.IndexOf("ViewModel"))
		dictResources.Add(
			New ResourceDictionary() With {
				.Source = New Uri(String.Format("SuchMasken;component/SuchMasken/ResourceDictionaries/{0}DataTemplates.xaml", strPrefix), UriKind.Relative)
			})

		' Added last, so on key clashes its resources win over the mask's templates.
		dictResources.Add(
			New ResourceDictionary() With {
				.Source = New Uri("SuchMasken;component/SuchMasken/ResourceDictionaries/ProjectSpecialResourceDict.xaml", UriKind.Relative)
			})

		'------------------------------------------------------------
		'Add Background-Gradient Brush to the search window
		find.Background = New LinearGradientBrush(
			New GradientStopCollection From {
				New GradientStop(TelerikThemeHelper.GetThemeBackgroundColor(pstrTelerikTheme), 0.0),
				New GradientStop(Colors.White, 1.0)},
			New Point(0, 0),
			New Point(0, 1))

		find.VM = pDataContext

		find.HwndParent = pintHwndParent
		' Zeige Infotext
		find.stpInfotext.Visibility = If(Not String.IsNullOrEmpty(pstrInfotext), Visibility.Visible, Visibility.Collapsed)
		find.txbInfotext.Text = If(Not String.IsNullOrEmpty(pstrInfotext), pstrInfotext, "")

		'Ermöglicht I.d.R. mittels Zugriffs auf Settings das Ein- bzw. Ausblenden von Suchbereichen (Komponenten) 
		BeforeShowDialogHook(pDataContext, pintBenutzerNr)

		' A new window is created per call, so handlers are attached here and detached after
		' closing.
		AddHandler find.Loaded, AddressOf Evt_FindList_Loaded
		AddHandler find.KeyDown, AddressOf Evt_FindList_KeyDown

		' Prevents a Ctrl+F5 from an earlier opening on the same instance from carrying over.
		_SaveDefaultSettings = False

		find.ShowDialog()

		RemoveHandler find.Loaded, AddressOf Evt_FindList_Loaded
		RemoveHandler find.KeyDown, AddressOf Evt_FindList_KeyDown

		Dim result = New List(Of Object)
		' A cancel returns an empty list, but settings are still saved below.
		If (find.Cancel) Then
			' Cancel --> Daher KEIN Ergebnis
		Else
			result = find.SelectedItems
		End If

		'--------------------------------------------------------
		'Einstellungen der Suche sichern
		If Not String.IsNullOrEmpty(pDataContext.StorageKey) Then
			pDataContext.SaveSettings()
		End If

		'--------------------------------------------------------------
		' Standard-Settings übernehmen auf XXX.XXX\StandardUserID
		If _SaveDefaultSettings Then
            Dim strErrMsg As String

            strErrMsg = ""
            ' Must follow SaveSettings so the layout just saved is what gets copied. A failure is
            ' only shown, the result is still returned, and prefstrErrMsg stays untouched.
            EinstellungRepository.TransferUserSettings(userDBSettings.UserID, StandardUserID, userDBSettings.UserID, strErrMsg, pDataContext.StorageKey, False, einstellungRepo, einstellungRepo)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                Dim strMsg As String

                strMsg = "Fehler beim Speichern der Standard-Einstellungen"
                ' Fehler nur anzeigen, Ergebnis trotzdem zurückgeben
                DialogService.Instance.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strErrMsg, "Details", MsgButton.OK, MsgImage.Error, MsgResult.None)
            End If
        End If

		'--------------------------------------------------------------
		'Add's for reducing memory consumption
		pDataContext.ClearItems()
		find.VM = Nothing
		find = Nothing
		' The second Collect reclaims objects whose finalizers ran in between.
		GC.Collect()
		GC.WaitForPendingFinalizers()
		GC.Collect()

		Return result
	End Function
End Class
End Namespace
