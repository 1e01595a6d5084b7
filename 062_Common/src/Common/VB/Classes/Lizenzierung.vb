' Loads a licensing implementation from LIC_Check.dll at runtime through reflection, initialises
' it with the directory and SQL settings, then registers a module number and reports the outcome
' to the user. LizenzierungLaden does the loading and returns errors through a ByRef string. Every
' LizenzPruefung overload ends in the IWin32Window overload, which shows all dialogs. The
' window-less overload passes Nothing, and the WPF overload wraps the window handle. A check
' passes only when ModulRegistrieren returns 0.
Imports LIC_Check_Interfaces
Imports System.Windows.Forms

Namespace Common.VB.Classes
Friend Class Lizenzierung
  ''' <summary>
  ''' Returns the initialised object, or Nothing with the reason in prefstrErrMsg, which is cleared
  ''' on entry.
  ''' </summary>
  Public Shared Function LizenzierungLaden(
    pstrLicCheckDllDir As String,
    pstrJETDBDir As String,
    pstrSQLServer As String,
    pstrSQLUser As String,
    pstrSQLPassword As String,
    ByRef prefstrErrMsg As String) As ILizenzierung
    Dim objLicCheck As ILizenzierung = Nothing

    prefstrErrMsg = ""

    Try
      Dim strLicCheckDllFilename = IO.Path.Combine(pstrLicCheckDllDir, "LIC_Check.dll")
      If Not IO.File.Exists(strLicCheckDllFilename) Then
        Throw New IO.FileNotFoundException("Lizenz-Modul nicht gefunden.", strLicCheckDllFilename)
      End If
      Dim assLicCheck = Reflection.Assembly.UnsafeLoadFrom(strLicCheckDllFilename)
      Dim ilic As ILizenzierung
      ' A missing type makes GetType return Nothing and CreateInstance throw. A type that does not
      ' implement ILizenzierung makes CType throw. Both cases end in the catch.
      ilic = CType(Activator.CreateInstance(assLicCheck.GetType("LIC_Check.Lizenzierung")), ILizenzierung)

      ilic.Init(pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPassword)
      ' Init reports failure through LastError rather than by throwing, so a non-empty LastError
      ' counts as failure.
      If Not String.IsNullOrEmpty(ilic.LastError) Then
        prefstrErrMsg = "Fehler beim Initialisieren des Lizenz-Moduls:" & vbNewLine & ilic.LastError
        Return Nothing
      End If

      objLicCheck = ilic
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try

    Return objLicCheck
  End Function

  Public Shared Function LizenzPruefung(
    pstrLicCheckDllDir As String,
    pstrJETDBDir As String,
    pstrSQLServer As String,
    pstrSQLPasswort As String,
    pstrSQLUser As String,
    pintModulNr As Integer,
    ByRef prefLizenzierung As ILizenzierung) As Boolean
    ' Typed as IWin32Window so that the Nothing argument selects the WinForms overload rather than
    ' the WPF one.
    Dim objParentWindow As IWin32Window = Nothing
    Return LizenzPruefung(objParentWindow, pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLPasswort, pstrSQLUser, pintModulNr, prefLizenzierung)
  End Function

  Public Shared Function LizenzPruefung(
    pParentWindow As IWin32Window,
    pstrLicCheckDllDir As String,
    pstrJETDBDir As String,
    pstrSQLServer As String,
    pstrSQLPasswort As String,
    pstrSQLUser As String,
    pintModulNr As Integer,
    ByRef prefLizenzierung As ILizenzierung) As Boolean
    Dim bolErg As Boolean = False

    ' Stays Nothing when loading fails, but keeps the loaded instance when registration fails
    ' afterwards.
    prefLizenzierung = Nothing

    Try
      Dim strError As String = ""
      ' The overloads take the password before the user, while LizenzierungLaden takes the user
      ' first, so the arguments are matched here by name.
      prefLizenzierung = LizenzierungLaden(pstrLicCheckDllDir, pstrJETDBDir,
                                           pstrSQLServer, pstrSQLUser, pstrSQLPasswort,
                                           strError)
      If Not String.IsNullOrEmpty(strError) Then
        If Not IsNothing(pParentWindow) Then
          MessageBox.Show(pParentWindow,
                          strError,
                          "Fehler beim Laden des Lizenz-Moduls",
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Error)
        Else
          MessageBox.Show(strError,
                          "Fehler beim Laden des Lizenz-Moduls",
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Error)
        End If

        Return False
      End If

      Dim intResult = prefLizenzierung.ModulRegistrieren(pintModulNr)
      If Not String.IsNullOrEmpty(prefLizenzierung.LastError) Then
        Dim strErrMsg = prefLizenzierung.LastError
        Dim strCaption = prefLizenzierung.ModulName(pintModulNr) & " - Lizenzierung"
        ' The result code picks the icon: 0 gives information, a negative code gives error and a
        ' positive code gives warning. For example, -1 shows an error box and returns False, while
        ' 0 with a message still returns True.
        Dim msgIcon = If(intResult = 0, MessageBoxIcon.Information,
                         If(intResult < 0, MessageBoxIcon.Error, MessageBoxIcon.Warning))
        If Not IsNothing(pParentWindow) Then
          MessageBox.Show(pParentWindow,
                          strErrMsg,
                          strCaption,
                          MessageBoxButtons.OK,
                          msgIcon)
        Else
          MessageBox.Show(strErrMsg,
                          strCaption,
                          MessageBoxButtons.OK,
                          msgIcon)
        End If
      End If
      ' Any non-zero result fails the check, whether or not a message was shown.
      If intResult <> 0 Then Return bolErg

      bolErg = True
    Catch ex As Exception
      If Not IsNothing(pParentWindow) Then
        MessageBox.Show(pParentWindow,
                        ErrorHelper.GetErrMsg(ex, True),
                        "Fehlermeldung...",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error)
      Else
        MessageBox.Show(ErrorHelper.GetErrMsg(ex, True),
                        "Fehlermeldung...",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error)
      End If
    End Try

    Return bolErg
  End Function

  Public Shared Function LizenzPruefung(
    pParentWindow As System.Windows.Window,
    pstrLicCheckDllDir As String,
    pstrJETDBDir As String,
    pstrSQLServer As String,
    pstrSQLPasswort As String,
    pstrSQLUser As String,
    pintModulNr As Integer,
    ByRef prefLizenzierung As ILizenzierung) As Boolean
    Dim bolErg As Boolean = False

    Try
      Dim win32Wrapper As Win32WindowWrapper = Nothing
      If Not IsNothing(pParentWindow) Then
        win32Wrapper = New Win32WindowWrapper(New System.Windows.Interop.WindowInteropHelper(pParentWindow).Handle)
      End If
      ' CType makes a Nothing wrapper still select the IWin32Window overload, which then shows
      ' message boxes without an owner.
      bolErg = LizenzPruefung(CType(win32Wrapper, IWin32Window), pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLPasswort, pstrSQLUser, pintModulNr, prefLizenzierung)
    Catch ex As Exception
      If Not IsNothing(pParentWindow) Then
        System.Windows.MessageBox.Show(pParentWindow,
                        ErrorHelper.GetErrMsg(ex, True),
                        "Fehlermeldung...",
                        System.Windows.MessageBoxButton.OK,
                        System.Windows.MessageBoxImage.Error)
      Else
        System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True),
                        "Fehlermeldung...",
                        System.Windows.MessageBoxButton.OK,
                        System.Windows.MessageBoxImage.Error)
      End If
    End Try

    Return bolErg
  End Function
End Class
End Namespace
