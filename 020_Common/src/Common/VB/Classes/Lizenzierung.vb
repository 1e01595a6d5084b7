' Loads the licence module LIC_Check.dll at run time and uses it to check whether a numbered
' module may run. LizenzierungLaden creates and initializes the module object and reports failures
' through a ByRef message rather than by throwing. The WPF overload and the owner-less
' LizenzPruefung overload both forward to the Windows Forms one. That overload loads the module,
' registers the module number and shows any message in a message box, owned by the parent window
' if one is given.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports LIC_Check_Interfaces

Namespace Common.VB.Classes
Friend Class Lizenzierung

  ''' <summary>
  ''' Returns the initialized object. It returns Nothing, with prefstrErrMsg set, if the DLL is
  ''' missing, fails to load or instantiate, or reports an error after Init.
  ''' </summary>
  Public Shared Function LizenzierungLaden(pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLUser As String, pstrSQLPassword As String, ByRef prefstrErrMsg As String) As ILizenzierung
    'Rückgabewert
    LizenzierungLaden = Nothing

    'Fehler-Parameter initialisieren
    prefstrErrMsg = ""

    Try

      'Pfade aufbereiten
      Dim dllSourcePath As String = Path.Combine(pstrLicCheckDllDir, "LIC_Check.dll")


      'LIC_Check-DLL prüfen
      If Not File.Exists(dllSourcePath) Then Throw New FileNotFoundException("Lizenz-Modul nicht gefunden.", dllSourcePath)


      'LIC_Check-DLL laden
      Dim clsLizenzierung As ILizenzierung = CType(Activator.CreateInstance(Assembly.UnsafeLoadFrom(dllSourcePath).GetType("LIC_Check.Lizenzierung")), ILizenzierung)


      'LIC_Check-DLL initialisieren
      clsLizenzierung.Init(pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPassword)


      'Prüfen ob alles korrekt initialisiert wurde
      If Not String.IsNullOrEmpty(clsLizenzierung.LastError) Then
        prefstrErrMsg = "Fehler beim Initialisieren des Lizenz-Moduls:" & vbCrLf & clsLizenzierung.LastError
        Exit Function
      End If


      'Lizenzierung kann verwendet werden
      LizenzierungLaden = clsLizenzierung

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try

  End Function

  Public Shared Function LizenzPruefung(pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLPasswort As String, pstrSQLUser As String, pintModulNr As Integer, ByRef prefLizenzierung As ILizenzierung) As Boolean
    LizenzPruefung = LizenzPruefung(DirectCast(Nothing, System.Windows.Forms.IWin32Window), pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLPasswort, pstrSQLUser, pintModulNr, prefLizenzierung)
  End Function

  ''' <summary>
  ''' Returns True only when loading succeeded and ModulRegistrieren returned 0. prefLizenzierung is
  ''' Nothing after a load failure but keeps the object when registration fails. Takes the password
  ''' before the user.
  ''' </summary>
  Public Shared Function LizenzPruefung(pParentWindow As System.Windows.Forms.IWin32Window, pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLPasswort As String, pstrSQLUser As String, pintModulNr As Integer, ByRef prefLizenzierung As ILizenzierung) As Boolean
    'Rückgabewert
    LizenzPruefung = False

    'Referenz auf Lizenzierungs-Objekt zurücksetzen
    prefLizenzierung = Nothing

    Try

      'LIC_Check-DLL laden
      Dim errormsg As String = ""
      ' Reordered here to LizenzierungLaden's user-then-password order.
      prefLizenzierung = Lizenzierung.LizenzierungLaden(pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPasswort, errormsg)

      'Fehlerprüfung
      If Not String.IsNullOrEmpty(errormsg) Then
        If Not IsNothing(pParentWindow) Then
          Call MessageBox.Show(pParentWindow, errormsg, "Fehler beim Laden des Lizenz-Moduls", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
          Call MessageBox.Show(errormsg, "Fehler beim Laden des Lizenz-Moduls", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        Exit Function
      End If


      'Lizenzierung des angegebenen Moduls prüfen
      Dim licresult As Integer = prefLizenzierung.ModulRegistrieren(pintModulNr)

      'Infomeldung des Lizenz-Moduls anzeigen
      If Not (String.IsNullOrEmpty(prefLizenzierung.LastError)) Then
        Dim errMessage As String = prefLizenzierung.LastError
        Dim errCaption As String = prefLizenzierung.ModulName(pintModulNr) & " - Lizenzierung"
        Dim msgBoxIcon As MessageBoxIcon = If(licresult = 0, MessageBoxIcon.Information, If(licresult < 0, MessageBoxIcon.Stop, MessageBoxIcon.Warning))

        If Not IsNothing(pParentWindow) Then
          Call MessageBox.Show(pParentWindow, errMessage, errCaption, MessageBoxButtons.OK, msgBoxIcon)
        Else
          Call MessageBox.Show(errMessage, errCaption, MessageBoxButtons.OK, msgBoxIcon)
        End If
      End If


      'Ergebnis der Lizenzierung auswerten
      If Not licresult = 0 Then Exit Function


      LizenzPruefung = True

    Catch ex As Exception
      If Not IsNothing(pParentWindow) Then
        Call MessageBox.Show(pParentWindow, ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Else
        Call MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End If
    End Try

  End Function

  Public Shared Function LizenzPruefung(pParentWindow As System.Windows.Window, pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLPasswort As String, pstrSQLUser As String, pintModulNr As Integer, ByRef prefLizenzierung As ILizenzierung) As Boolean
    'Rückgabewert
    LizenzPruefung = False

    Try

      Dim dll32wrapper As Win32WindowWrapper = Nothing
      ' A WPF window is not an IWin32Window, so its native handle is wrapped for the Windows Forms
      ' overload. Without a parent the wrapper stays Nothing and the boxes appear unowned.
      If Not IsNothing(pParentWindow) Then dll32wrapper = New Win32WindowWrapper(New System.Windows.Interop.WindowInteropHelper(pParentWindow).Handle)

      LizenzPruefung = LizenzPruefung(DirectCast(dll32wrapper, System.Windows.Forms.IWin32Window), pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLPasswort, pstrSQLUser, pintModulNr, prefLizenzierung)

    Catch ex As Exception
      If Not IsNothing(pParentWindow) Then
        Call System.Windows.MessageBox.Show(pParentWindow, ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      Else
        Call System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End If
    End Try

  End Function

End Class
End Namespace
