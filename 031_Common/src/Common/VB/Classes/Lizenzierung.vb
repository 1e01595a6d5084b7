Imports LIC_Check_Interfaces

Namespace Common.VB.Classes
''' <summary>
''' Hilfsfunktionen für die Lizenz-Prüfung
''' </summary>
Friend Class Lizenzierung

  ''' <summary>
  ''' Lädt die Lizenzierungs-Schnittstelle
  ''' </summary>
  ''' <param name="pstrLicCheckDllDir">Pfad auf die Dll (inkl. Dll-Name)
  ''' für die Lizenz-Überprüfung > App.Path</param>
  ''' <param name="pstrJETDBDir">Pfad zur Datenbank (inkl. DB-Name)</param>
  ''' <param name="pstrSQLServer">SQL-Server-Name bzw. Instanz</param>
  ''' <param name="pstrSQLUser">SQL-Server-Benutzeraccount</param>
  ''' <param name="pstrSQLPassword">SQL-Server-Benutzeraccount-Passwort</param>
  ''' <param name="prefstrErrMsg">Fehlermeldung</param>
  ''' <returns>Geladene Lizenzierung</returns>
  Public Shared Function LizenzierungLaden(pstrLicCheckDllDir As String,
                                           pstrJETDBDir As String,
                                           pstrSQLServer As String,
                                           pstrSQLUser As String,
                                           pstrSQLPassword As String,
                                           ByRef prefstrErrMsg As String) As ILizenzierung
    ' Both outputs are set first so that every exit path leaves them defined. Callers test
    ' prefstrErrMsg, not the return value.
    LizenzierungLaden = Nothing
    prefstrErrMsg = ""

    Try
      'Dll-Datei ermitteln, laden und Lizenzierung ermitteln
      Dim strLicCheckDll As String = System.IO.Path.Combine(pstrLicCheckDllDir, "LIC_Check.dll")
      ' This check fails early with a FileNotFoundException that names the full path. The catch
      ' below turns it into the error message.
      If Not System.IO.File.Exists(strLicCheckDll) Then Throw New System.IO.FileNotFoundException("Lizenz-Modul nicht gefunden.",
                                                                                                  strLicCheckDll)

      ' The type "LIC_Check.Lizenzierung" is created through its parameterless constructor and
      ' must implement ILizenzierung. A missing type or a failed cast throws, and the catch turns
      ' that into an error message.
      Dim clsLicensing As ILizenzierung = CType(Activator.CreateInstance(Reflection.Assembly.UnsafeLoadFrom(strLicCheckDll).GetType("LIC_Check.Lizenzierung")), ILizenzierung)

      'Properties und Methoden von Lizenzierungen ausführen (falls vorhanden)
      clsLicensing.Init(pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPassword)

      ' Init reports failure through LastError, not by throwing. In that case the function returns
      ' Nothing with the message set.
      If Not String.IsNullOrEmpty(clsLicensing.LastError) Then
        'Fehlermeldung zurückgeben
        prefstrErrMsg = "Fehler beim Initialisieren des Lizenz-Moduls:" & vbNewLine &
                        clsLicensing.LastError
        Exit Function
      End If

      'Result
      LizenzierungLaden = clsLicensing

    Catch ex As Exception
      'Bei Fehler Fehlermeldung
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try
  End Function

  ''' <summary>
  ''' Lizenzprüfung
  ''' </summary>
  ''' <param name="pstrLicCheckDllDir">Pfad auf die Dll (inkl. Dll-Name)
  ''' für die Lizenz-Überprüfung > App.Path</param>
  ''' <param name="pstrJETDBDir">Pfad zur Datenbank (inkl. DB-Name)</param>
  ''' <param name="pstrSQLServer">SQL-Server-Name bzw. Instanz</param>
  ''' <param name="pstrSQLPasswort">SQL-Server-Benutzeraccount-Passwort</param>
  ''' <param name="pstrSQLUser">SQL-Server-Benutzeraccount</param>
  ''' <param name="pintModulNr">Modul-Nr. aus enuModulInfo</param>
  ''' <param name="prefLizenzierung">Lizenzierung-Objekt, welches für weitere Lizenzprüfungen
  ''' verwendet werden kann (ModulGetClients etc.).</param>
  ''' <returns>true if successful</returns>
  Public Shared Function LizenzPruefung(pstrLicCheckDllDir As String,
                                        pstrJETDBDir As String,
                                        pstrSQLServer As String,
                                        pstrSQLPasswort As String,
                                        pstrSQLUser As String,
                                        pintModulNr As Integer,
                                        ByRef prefLizenzierung As ILizenzierung) As Boolean
    ' Nothing as parent makes the message boxes appear without an owner window.
    Return LizenzPruefung(CType(Nothing, System.Windows.Forms.IWin32Window), pstrLicCheckDllDir, pstrJETDBDir,
                          pstrSQLServer, pstrSQLPasswort, pstrSQLUser,
                          pintModulNr, prefLizenzierung)
  End Function

  ''' <summary>
  ''' Lizenzprüfung
  ''' </summary>
  ''' <param name="pParentWindow"></param>
  ''' <param name="pstrLicCheckDllDir">Pfad auf die Dll (inkl. Dll-Name)
  ''' für die Lizenz-Überprüfung > App.Path</param>
  ''' <param name="pstrJETDBDir">Pfad zur Datenbank (inkl. DB-Name)</param>
  ''' <param name="pstrSQLServer">SQL-Server-Name bzw. Instanz</param>
  ''' <param name="pstrSQLPasswort">SQL-Server-Benutzeraccount-Passwort</param>
  ''' <param name="pstrSQLUser">SQL-Server-Benutzeraccount</param>
  ''' <param name="pintModulNr">Modul-Nr. aus enuModulInfo</param>
  ''' <param name="prefLizenzierung">Lizenzierung-Objekt, welches für weitere Lizenzprüfungen
  ''' verwendet werden kann (ModulGetClients etc.).</param>
  ''' <returns>true falls Lizenz OK, sonst false</returns>
  Public Shared Function LizenzPruefung(pParentWindow As System.Windows.Forms.IWin32Window,
                                        pstrLicCheckDllDir As String,
                                        pstrJETDBDir As String,
                                        pstrSQLServer As String,
                                        pstrSQLPasswort As String,
                                        pstrSQLUser As String,
                                        pintModulNr As Integer,
                                        ByRef prefLizenzierung As ILizenzierung) As Boolean
    LizenzPruefung = False
    ' Cleared up front so callers never keep a stale object after a failed check.
    prefLizenzierung = Nothing

    Try
      'Lizenzierung laden
      Dim strErrMsg As String = ""
      ' Parameter order differs between the two methods: LizenzierungLaden takes the user before
      ' the password, and this method takes the password before the user. The arguments are
      ' crossed on purpose.
      prefLizenzierung = LizenzierungLaden(pstrLicCheckDllDir,
                                           pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPasswort,
                                           strErrMsg)

      ' A load failure is shown to the user, and the function returns False with prefLizenzierung
      ' left as Nothing.
      If Not String.IsNullOrEmpty(strErrMsg) Then
        If Not IsNothing(pParentWindow) Then
          System.Windows.Forms.MessageBox.Show(pParentWindow, strErrMsg, "Fehler beim Laden des Lizenz-Moduls",
                                               System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Else
          System.Windows.Forms.MessageBox.Show(strErrMsg, "Fehler beim Laden des Lizenz-Moduls",
                                               System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End If
        Exit Function
      End If

      'Modulstart
      Dim intResult As Integer = prefLizenzierung.ModulRegistrieren(pintModulNr)
      ' LastError is shown whenever it is set, even when the result is 0. The icon follows the
      ' result: 0 is information, negative is error, positive is warning.
      If Not String.IsNullOrEmpty(prefLizenzierung.LastError) Then
        Dim strErrMsg1 As String = prefLizenzierung.LastError
        Dim strErrMsg2 As String = prefLizenzierung.ModulName(pintModulNr) & " - Lizenzierung"
        Dim intMboxIcon As System.Windows.Forms.MessageBoxIcon = If(intResult = 0, System.Windows.Forms.MessageBoxIcon.Information,
                                                                 If(intResult < 0, System.Windows.Forms.MessageBoxIcon.Error,
                                                                     System.Windows.Forms.MessageBoxIcon.Warning))
        If Not IsNothing(pParentWindow) Then
          System.Windows.Forms.MessageBox.Show(pParentWindow, strErrMsg1, strErrMsg2, System.Windows.Forms.MessageBoxButtons.OK, intMboxIcon)
        Else
          System.Windows.Forms.MessageBox.Show(strErrMsg1, strErrMsg2, System.Windows.Forms.MessageBoxButtons.OK, intMboxIcon)
        End If
      End If

      ' Any nonzero result fails the check, including positive ones shown only as a warning.
      ' prefLizenzierung stays set in that case.
      If intResult <> 0 Then Exit Function

      'Prüfung OK. Kein Fehler oder Abbruch
      LizenzPruefung = True
    Catch ex As Exception
      ' Exceptions are shown rather than rethrown, and the function returns False.
      If Not IsNothing(pParentWindow) Then
        System.Windows.Forms.MessageBox.Show(pParentWindow, ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...",
                                             System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
      Else
        System.Windows.Forms.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...",
                                             System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
      End If
    End Try
  End Function

  ''' <summary>
  ''' Lizenzprüfung
  ''' </summary>
  ''' <param name="pParentWindow"></param>
  ''' <param name="pstrLicCheckDllDir">Pfad auf die Dll (inkl. Dll-Name)
  ''' für die Lizenz-Überprüfung > App.Path</param>
  ''' <param name="pstrJETDBDir">Pfad zur Datenbank (inkl. DB-Name)</param>
  ''' <param name="pstrSQLServer">SQL-Server-Name bzw. Instanz</param>
  ''' <param name="pstrSQLPasswort">SQL-Server-Benutzeraccount-Passwort</param>
  ''' <param name="pstrSQLUser">SQL-Server-Benutzeraccount</param>
  ''' <param name="pintModulNr">Modul-Nr. aus enuModulInfo</param>
  ''' <param name="prefLizenzierung">Lizenzierung-Objekt, welches für weitere Lizenzprüfungen
  ''' verwendet werden kann (ModulGetClients etc.).</param>
  ''' <returns>true falls Lizenz OK, sonst false</returns>
  Public Shared Function LizenzPruefung(pParentWindow As System.Windows.Window,
                                        pstrLicCheckDllDir As String,
                                        pstrJETDBDir As String,
                                        pstrSQLServer As String,
                                        pstrSQLPasswort As String,
                                        pstrSQLUser As String,
                                        pintModulNr As Integer,
                                        ByRef prefLizenzierung As ILizenzierung) As Boolean
    ' prefLizenzierung is reset by the overload called below.
    LizenzPruefung = False

    Try
      Dim wpfWin32WindowWrapper As Win32WindowWrapper = Nothing
      If Not IsNothing(pParentWindow) Then
        ' The WPF window is wrapped by its handle so the WinForms message boxes can use it as
        ' owner. A window that has not been shown yet has a zero handle.
        wpfWin32WindowWrapper = New Win32WindowWrapper(New System.Windows.Interop.WindowInteropHelper(pParentWindow).Handle)
      End If
      LizenzPruefung = LizenzPruefung(CType(wpfWin32WindowWrapper, System.Windows.Forms.IWin32Window), pstrLicCheckDllDir, pstrJETDBDir,
                                      pstrSQLServer, pstrSQLPasswort, pstrSQLUser,
                                      pintModulNr, prefLizenzierung)
    Catch ex As Exception
      ' The inner overload handles its own errors, so this mainly catches failures in building the
      ' wrapper.
      If Not IsNothing(pParentWindow) Then
        System.Windows.MessageBox.Show(pParentWindow, ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...",
                                       System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      Else
        System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...",
                                       System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End If
    End Try
  End Function

End Class
End Namespace
