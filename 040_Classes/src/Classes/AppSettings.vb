' Holds the add-in's process-wide state in shared fields and exposes it through shared properties.
' Some properties are backed by My.Settings and save on every set. Others read and write variables
' of Word's active document, where the Set methods store user, company, customer and project
' numbers in prefixed text form and the getters parse them back. Each read of WDBenutzer or
' WDFirma resolves the current number through a chain of fallbacks and writes it back. When that
' number changed and DataAccess is set, the read then reloads the cached entity from the database.
Imports System.Reflection
Imports System.Windows.Forms
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports LIC_Check_Interfaces
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Namespace Classes
    Partial Public Class AppSettings

        ''' <summary>
        ''' Names of the document variables. GetDocVar and SetDocVar match them ignoring case, so a
        ''' variable stored with other casing is found and updated in place.
        ''' </summary>
        Private Const DOCVAR_BENUTZERNR = "wdBenutzerNr"
        Private Const DOCVAR_FIRMENNR = "wdFirmenNr"
        Private Const DOCVAR_ISTMITARBEITERADRESSE = "wdIstMitarbeiterAdresse"
        Private Const DOCVAR_KUNDENNR = "wdKundenNr"
        Private Const DOCVAR_PROJEKTNR = "wdPrjNr"

        ''' <summary>
        ''' These fields are shared across the whole add-in. Clear resets them all except
        ''' _AddInTempPfad and _Lizenzierung.
        ''' </summary>
        Private Shared _AddInAnzeigen As Boolean
        Private Shared _AddInDateiPfad As String = ""
        Private Shared _AddInInstance As COMAddIn
        Private Shared _AddInTempPfad As String = ""
        Private Shared _DataAccess As DataAccess
        Private Shared _Lizenzierung As ILizenzierung
        Private Shared _RibbonUI As IRibbonUI
        Private Shared _WDBenutzer As VelvelorPasswd
        Private Shared _WDFirma As VelvelorFirma
        Private Shared _VelveLorDokuPfad As String = ""
        Private Shared _WordApp As Word.Application

        ''' <summary>Merker: Hat das AddIn einer Dokumentvorlage zugeschaffen?
        ''' </summary>
        Public Shared Property AddInAnzeigen As Boolean
            Get
                Return _AddInAnzeigen
            End Get
            Set(value As Boolean)
                _AddInAnzeigen = value
            End Set
        End Property

        Public Shared Property AddInDateiPfad As String
            Get
                Return _AddInDateiPfad
            End Get
            Set(value As String)
                _AddInDateiPfad = value
            End Set
        End Property

        Public Shared Property AddInInstance As COMAddIn
            Get
                Return _AddInInstance
            End Get
            Set(value As COMAddIn)
                _AddInInstance = value
            End Set
        End Property

        Public Shared Property AddInTempPfad As String
            Get
                Return _AddInTempPfad
            End Get
            Set(value As String)
                _AddInTempPfad = value
            End Set
        End Property

        ''' <summary>Adressengruppe für Word
        ''' </summary>
        Public Shared ReadOnly Property AdressArt As EnumAdressgruppe
            Get
                ' SetKundenNr stores the address-group abbreviation as the first character of the
                ' customer number, so only that character is passed on. With no document or no
                ' variable, an empty string is passed.
                Return Adresse.GetAdressgruppe(Left(GetDocVar(DOCVAR_KUNDENNR), 1))
            End Get
        End Property

        Public Shared Property AskForAddressOptions As Boolean
            Get
                Return My.Settings.AskForAddressOptions
            End Get
            Set(value As Boolean)
                ' Settings-backed properties read My.Settings directly and save all settings on
                ' each set, not just the changed value.
                My.Settings.AskForAddressOptions = value
                My.Settings.Save()
            End Set
        End Property

        Public Shared Property DataAccess As DataAccess
            Get
                Return _DataAccess
            End Get
            Set(value As DataAccess)
                _DataAccess = value
            End Set
        End Property

        Public Shared Property InsertFaxDataField As Boolean
            Get
                Return My.Settings.InsertFaxDataField
            End Get
            Set(value As Boolean)
                My.Settings.InsertFaxDataField = value
                My.Settings.Save()
            End Set
        End Property

        Public Shared Property InsertImageNotes As Boolean
            Get
                Return My.Settings.InsertImageNotes
            End Get
            Set(value As Boolean)
                My.Settings.InsertImageNotes = value
                My.Settings.Save()
            End Set
        End Property

        Public Shared Property InsertLinebreaks As Boolean
            Get
                Return My.Settings.InsertLinebreaks
            End Get
            Set(value As Boolean)
                My.Settings.InsertLinebreaks = value
                My.Settings.Save()
            End Set
        End Property

        Public Shared Property InsertPhoneDataField As Boolean
            Get
                Return My.Settings.InsertPhoneDataField
            End Get
            Set(value As Boolean)
                My.Settings.InsertPhoneDataField = value
                My.Settings.Save()
            End Set
        End Property

        Public Shared ReadOnly Property IstMitarbeiterAdresse As Boolean
            Get
                Dim blnIstMitarbeiterAdresse As Boolean
                ' The variable holds Boolean.ToString output as written by SetKundenNr. A missing
                ' or unparsable value leaves the result False.
                Boolean.TryParse(GetDocVar(DOCVAR_ISTMITARBEITERADRESSE), blnIstMitarbeiterAdresse)
                Return blnIstMitarbeiterAdresse
            End Get
        End Property

        Public Shared ReadOnly Property KundenNr As String
            Get
                Dim strKundenNr As String

                ' Employee addresses are stored without a group prefix, so the value is returned
                ' whole. Otherwise Mid drops the first character, e.g. a one-letter prefix plus
                ' "4711" yields "4711".
                If IstMitarbeiterAdresse Then
                    strKundenNr = GetDocVar(DOCVAR_KUNDENNR)
                Else
                    strKundenNr = Mid(GetDocVar(DOCVAR_KUNDENNR), 2)
                End If

                Return strKundenNr
            End Get
        End Property

        Public Shared Property Lizenzierung As ILizenzierung
            Get
                Return _Lizenzierung
            End Get
            Set(value As ILizenzierung)
                _Lizenzierung = value
            End Set
        End Property

        Public Shared ReadOnly Property ProjektNr As String
            Get
                ' SetProjektNr stores the number behind an "R" or "P" marker, which Mid drops,
                ' e.g. "R1234" gives "1234". An empty variable gives an empty string.
                Return Mid(GetDocVar(DOCVAR_PROJEKTNR), 2)
            End Get
        End Property

        Public Shared ReadOnly Property Reparatur As Boolean
            Get
                ' This is True only when the stored value starts with the "R" that SetProjektNr
                ' writes when pbolReparatur is True. Empty or "P"-prefixed values give False.
                Return Left(GetDocVar(DOCVAR_PROJEKTNR), 1) = "R"
            End Get
        End Property

        Public Shared Property RibbonUI As IRibbonUI
            Get
                Return _RibbonUI
            End Get
            Set(value As IRibbonUI)
                _RibbonUI = value
            End Set
        End Property

        ''' <summary>Aktueller Velvelorer Benutzer
        ''' </summary>
        Public Shared ReadOnly Property WDBenutzer As VelvelorPasswd
            Get
                ' The cached instance is created once and afterwards only passed as the mapping
                ' target, never replaced. So entWDBenutzer is the very object held in the cache.
                If IsNothing(_WDBenutzer) Then _WDBenutzer = New VelvelorPasswd
                Dim entWDBenutzer As VelvelorPasswd = _WDBenutzer
                ' GetBenutzerNr has side effects: each read of this property writes the number
                ' into the active document and may save My.Settings.
                Dim intBenutzerNr As Integer = GetBenutzerNr()

                ' The lookup runs only when the number differs from the cached Nummer and
                ' DataAccess is set. Without DataAccess, the cached object, possibly a fresh empty
                ' one, is returned as is. If no row is found, Nummer keeps its old value and the
                ' next read queries again.
                If _WDBenutzer.Nummer <> intBenutzerNr And Not IsNothing(DataAccess) Then
                    ' Number 999 is not loaded from the database; the account from
                    ' VelvelorPasswd.CreateSupervisor is mapped in instead.
                    If intBenutzerNr = 999 Then
                        Dim strFehler As String = ""
                        Mapper.Map(VelvelorPasswd.CreateSupervisor, _WDBenutzer, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)

                        If Not String.IsNullOrEmpty(strFehler) Then MessageBox.Show("Fehler beim Erstellen des Supervisor-Benutzerkontos" + vbNewLine + vbNewLine + strFehler, "CodexWordAddIn - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        Dim repVelvelorPasswd As New VelvelorPasswdRepository(DataAccess)
                        Dim strFehler As String = ""
                        Dim entWinPw = repVelvelorPasswd.GetByNummer(intBenutzerNr, strFehler)
                        If Not IsNothing(entWinPw) Then Mapper.Map(entWinPw, _WDBenutzer, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
                        ' A non-empty strFehler after the repository call is shown to the user.
                        ' The property still returns the cached object.
                        If Not String.IsNullOrEmpty(strFehler) Then MessageBox.Show("Fehler beim Laden der Benutzerdaten aus der Datenbank" + vbNewLine + vbNewLine + strFehler, "CodexWordAddIn - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If

                Return entWDBenutzer
            End Get
        End Property

        ''' <summary>Aktuelle Velvelorer Firma
        ''' </summary>
        Public Shared ReadOnly Property WDFirma As VelvelorFirma
            Get
                If IsNothing(_WDFirma) Then _WDFirma = New VelvelorFirma
                Dim entWDFirma As VelvelorFirma = _WDFirma
                Dim intFirmenNr As Integer = GetFirmenNr()
                ' This follows the same pattern as WDBenutzer, keyed on RecordNr and resolved
                ' through GetFirmenNr.
                If _WDFirma.RecordNr <> intFirmenNr And Not IsNothing(DataAccess) Then
                    Dim repVelvelorFirma As New VelvelorFirmaRepository(DataAccess)
                    Dim strFehler As String = ""
                    Dim entWinPw = repVelvelorFirma.GetByRecordNr(intFirmenNr, strFehler)

                    ' If no row exists and no error came back, a blank company carrying only the
                    ' requested RecordNr is mapped in. The cached RecordNr then matches, so later
                    ' reads skip the query. After an error, the old data stays and the next read
                    ' retries.
                    If Not IsNothing(entWinPw) Then
                        Mapper.Map(entWinPw, _WDFirma, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
                    ElseIf String.IsNullOrEmpty(strFehler) Then
                        Mapper.Map(New VelvelorFirma With {.RecordNr = intFirmenNr}, _WDFirma, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
                    End If
                    If Not String.IsNullOrEmpty(strFehler) Then MessageBox.Show("Fehler beim Laden der Firmendaten aus der Datenbank" + vbNewLine + vbNewLine + strFehler, "CodexWordAddIn - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                Return entWDFirma
            End Get
        End Property

        Public Shared Property VelveLorDokuPfad As String
            Get
                Return _VelveLorDokuPfad
            End Get
            Set(value As String)
                _VelveLorDokuPfad = value
            End Set
        End Property

        Public Shared Property VelvelorPfadServer As String
            Get
                Return My.Settings.VelvelorPfadServer
            End Get
            Set(value As String)
                My.Settings.VelvelorPfadServer = value
                My.Settings.Save()
            End Set
        End Property

        Public Shared Property WordApp As Word.Application
            Get
                Return _WordApp
            End Get
            Set(value As Word.Application)
                _WordApp = value
            End Set
        End Property

        ''' <summary>Let you wrap a Win32 handle (hwnd) into a IWin32Window, so it can be used inside a dialog/message box owner without leaking any .net window object.
        ''' </summary>
        Public Shared ReadOnly Property WordWin32Window As IWin32Window
            Get
                ' A new wrapper around the current handle is created on every read.
                Return New Win32WindowWrapper(WordWindowHandle)
            End Get
        End Property

        Public Shared ReadOnly Property WordWindowHandle As IntPtr
            Get
                Dim ptrHandle As New IntPtr
                Try
                    If Not IsNothing(WordApp) Then
                        ' The handle is the current process's main window, the host the add-in
                        ' runs in. WordApp only decides whether it is fetched. Without WordApp, or
                        ' if the call throws, IntPtr.Zero is returned.
                        ptrHandle = Process.GetCurrentProcess.MainWindowHandle
                    End If
                Catch ex As Exception
                End Try

                Return ptrHandle
            End Get
        End Property

        ''' <summary>
        ''' Only the shared fields are reset; My.Settings and document variables keep their values.
        ''' </summary>
        Public Shared Sub Clear()
            _AddInAnzeigen = False
            _AddInDateiPfad = ""
            _AddInInstance = Nothing
            _DataAccess = Nothing
            _RibbonUI = Nothing
            _WDBenutzer = Nothing
            _WDFirma = Nothing
            _VelveLorDokuPfad = ""
            _WordApp = Nothing
        End Sub

        ''' <summary>Ermittelt den angemeldeten Velvelor-Benutzer
        ''' </summary>
        Private Shared Function GetBenutzerNr() As Integer
            ' Resolution order: first the document variable. If that is not positive and a process
            ' named Velvelor runs, the Letzte_PID entry of calsaVex.ini in roaming AppData is
            ' used. Otherwise the saved Letzte_BenutzerNr is used, and only if that is not
            ' positive, the same INI entry. E.g. empty variable, no Velvelor process and setting 5
            ' give 5.
            Dim intBenutzerNr As Integer = 0
            Dim strBenutzerNr As String = GetDocVar(DOCVAR_BENUTZERNR)
            Int32.TryParse(strBenutzerNr, intBenutzerNr)

            If intBenutzerNr <= 0 Then
                If Process.GetProcessesByName("Velvelor").Length > 0 Then
                    Dim strIniDatei As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\calsaVex.ini"
                    Int32.TryParse(IniFileHelper.ReadFromIni("Letzte_PID", "Firma", "0", strIniDatei), intBenutzerNr)
                Else
                    intBenutzerNr = My.Settings.Letzte_BenutzerNr

                    If intBenutzerNr <= 0 Then
                        Dim strIniDatei As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\calsaVex.ini"
                        Int32.TryParse(IniFileHelper.ReadFromIni("Letzte_PID", "Firma", "0", strIniDatei), intBenutzerNr)
                    End If
                End If
            End If

            ' The result is written back even when it is 0. Values of 0 or below stay unresolved,
            ' because they trigger the fallbacks again on the next read.
            SetBenutzerNr(intBenutzerNr)

            Return intBenutzerNr
        End Function

        Private Shared Function GetDocVar(ByVal pstrVarName As String) As String
            Dim strVarValue As String = ""
            ' With no application, document or variable collection, the empty string is returned,
            ' which the callers' TryParse calls turn into 0 or False.
            If IsNothing(WordApp) OrElse IsNothing(WordApp.ActiveDocument) OrElse IsNothing(WordApp.ActiveDocument.Variables) Then Return strVarValue

            Dim strVarName As String = ""
            ' The first variable whose name matches ignoring case wins; a missing one yields the
            ' empty string.
            For Each objVariable As Word.Variable In WordApp.ActiveDocument.Variables

                If String.Equals(objVariable.Name, pstrVarName, StringComparison.InvariantCultureIgnoreCase) Then
                    strVarName = objVariable.Value
                    Exit For
                End If
            Next

            strVarValue = strVarName
            Return strVarValue
        End Function

        Private Shared Function GetFirmenNr() As Integer
            Dim intFirmenNr As Integer = 0
            ' This uses the same resolution order as GetBenutzerNr, but with the Letzte_Firma
            ' entry and the Letzte_FirmenNr setting. The INI file here is calsavex.ini under
            ' VelvelorPfadServer rather than AppData.
            Dim strFirmenNr As String = GetDocVar(DOCVAR_FIRMENNR)
            Int32.TryParse(strFirmenNr, intFirmenNr)

            If intFirmenNr <= 0 Then
                If Process.GetProcessesByName("Velvelor").Length > 0 Then
                    Dim strIniDatei As String = IO.Path.Combine(VelvelorPfadServer, "calsavex.ini")

                    Int32.TryParse(IniFileHelper.ReadFromIni("Letzte_Firma", "Firma", "0", strIniDatei), intFirmenNr)
                Else
                    intFirmenNr = My.Settings.Letzte_FirmenNr

                    If intFirmenNr <= 0 Then
                        Dim strIniDatei As String = IO.Path.Combine(VelvelorPfadServer, "calsavex.ini")
                        Int32.TryParse(IniFileHelper.ReadFromIni("Letzte_Firma", "Firma", "0", strIniDatei), intFirmenNr)
                    End If
                End If
            End If

            ' SetFirmenNr also saves the setting and updates DataAccess.FirmenNr, so any read of
            ' WDFirma can change the company the data layer uses.
            SetFirmenNr(intFirmenNr)

            Return intFirmenNr
        End Function

        ''' <summary>Writes a document variable (the counterpart of GetDocVar): an existing variable of that name
        ''' gets the value, else it is added. Without a document nothing is written.
        ''' </summary>
        Private Shared Sub SetDocVar(ByVal pstrVarName As String, ByVal pstrVarValue As String)
            If IsNothing(WordApp) OrElse IsNothing(WordApp.ActiveDocument) OrElse IsNothing(WordApp.ActiveDocument.Variables) Then Return

            For Each objVariable As Word.Variable In WordApp.ActiveDocument.Variables
                If String.Equals(objVariable.Name, pstrVarName, StringComparison.InvariantCultureIgnoreCase) Then
                    objVariable.Value = pstrVarValue
                    Return
                End If
            Next

            WordApp.ActiveDocument.Variables.Add(pstrVarName, pstrVarValue)
        End Sub

        Public Shared Sub SetBenutzerNr(ByVal pintBenutzerNr As Integer)
            SetDocVar(DOCVAR_BENUTZERNR, pintBenutzerNr.ToString)

            ' 999 is kept out of Letzte_BenutzerNr, so the supervisor number never becomes the
            ' fallback for documents without a user number.
            If pintBenutzerNr <> 999 Then
                My.Settings.Letzte_BenutzerNr = pintBenutzerNr
                My.Settings.Save()
            End If
        End Sub

        Public Shared Sub SetFirmenNr(ByVal pintFirmenNr As Integer)
            SetDocVar(DOCVAR_FIRMENNR, pintFirmenNr.ToString)
            My.Settings.Letzte_FirmenNr = pintFirmenNr
            My.Settings.Save()
            ' Without DataAccess, only the document and settings are updated.
            If Not IsNothing(DataAccess) Then DataAccess.FirmenNr = pintFirmenNr
        End Sub

        Public Shared Sub SetKundenNr(ByVal penuAdressArt As EnumAdressgruppe, ByVal pstrKundenNr As String, ByVal pbolIstMitarbeiterAdresse As Boolean)
            Dim strKundenNr As String

            ' Other addresses get the abbreviation from GetAdressKuerzel in front. AdressArt and
            ' KundenNr split it off again by position, so round-tripping needs that abbreviation
            ' to be one character long.
            If pbolIstMitarbeiterAdresse Then
                strKundenNr = pstrKundenNr
            Else
                strKundenNr = Adresse.GetAdressKuerzel(penuAdressArt) & pstrKundenNr
            End If

            ' The flag is stored alongside the number because KundenNr needs it to know whether a
            ' prefix is present.
            SetDocVar(DOCVAR_ISTMITARBEITERADRESSE, pbolIstMitarbeiterAdresse.ToString)
            SetDocVar(DOCVAR_KUNDENNR, strKundenNr)
        End Sub

        Public Shared Sub SetProjektNr(ByVal pbolReparatur As Boolean, ByVal pstrProjektNr As String)
            Dim strProjektNr As String = ""

            ' An empty or Nothing number clears the variable instead of storing a bare marker, so
            ' ProjektNr returns "" and Reparatur False. E.g. (True, "1234") stores "R1234".
            If Not String.IsNullOrEmpty(pstrProjektNr) Then strProjektNr = If(pbolReparatur, "R", "P") & pstrProjektNr

            SetDocVar(DOCVAR_PROJEKTNR, strProjektNr)
        End Sub
    End Class
End Namespace
