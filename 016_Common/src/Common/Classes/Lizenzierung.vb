' Loads a licence component from LIC_Check.dll at run time and uses it to decide whether a
' numbered module may start, showing problems in message boxes. LizenzierungLaden creates the type
' LIC_Check.Lizenzierung from the DLL by reflection, casts it to ILizenzierung and initialises it
' with the database settings. It reports failures through a ByRef message instead of exceptions.
' Every LizenzPruefung overload ends in the WinForms one: the variant without an owner passes
' Nothing, and the WPF variant first wraps its window's handle. That overload loads the component,
' registers the module and returns True only for code 0.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Forms

Namespace Common.Classes

    Friend Class Lizenzierung

        ''' <summary>
        ''' Returns the initialised component, or Nothing with prefstrErrMsg set. Callers test the
        ''' message, which is cleared on entry so text from an earlier call cannot carry over.
        ''' </summary>
        Public Shared Function LizenzierungLaden(pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLUser As String, pstrSQLPassword As String, ByRef prefstrErrMsg As String) As LIC_Check_Interfaces.ILizenzierung
            Dim retLizenzierung As LIC_Check_Interfaces.ILizenzierung = Nothing

            prefstrErrMsg = ""

            Try
                'LIC_Check.dll aus Projekte\Application\v41\bin kopieren

                Dim strLicCheckDLLPath As String = Path.Combine(pstrLicCheckDllDir, "LIC_Check.dll")
                ' Throwing here sends the missing-file case to the Catch below, so it surfaces as
                ' GetErrMsg text rather than as an exception.
                If File.Exists(strLicCheckDLLPath) = False Then Throw New FileNotFoundException("Lizenz-Modul nicht gefunden.", strLicCheckDLLPath)

                Dim objLIC_Check As Assembly = Assembly.UnsafeLoadFrom(strLicCheckDLLPath) '***.dll laden
                ' If the DLL has no type LIC_Check.Lizenzierung, GetType returns Nothing and
                ' CreateInstance throws. A type that does not implement ILizenzierung makes CType
                ' throw. Both cases end in the Catch.
                Dim Lizenzierung As LIC_Check_Interfaces.ILizenzierung = CType(Activator.CreateInstance(objLIC_Check.GetType("LIC_Check.Lizenzierung")), LIC_Check_Interfaces.ILizenzierung)

                Lizenzierung.Init(pstrLicCheckDllDir, pstrJETDBDir, pstrSQLServer, pstrSQLUser, pstrSQLPassword)

                ' Init reports problems through LastError, so non-empty text here means failure
                ' and the function returns Nothing.
                If String.IsNullOrEmpty(Lizenzierung.LastError) = False Then
                    prefstrErrMsg = "Fehler beim Initialisieren des Lizenz-Moduls:" & vbNewLine & Lizenzierung.LastError
                    Exit Function
                End If

                retLizenzierung = Lizenzierung

            Catch ex As Exception
                prefstrErrMsg = GetErrMsg(ex, True)
            End Try

            Return retLizenzierung
        End Function

        ''' <summary>
        ''' The parameter order here is SQL password then SQL user, the reverse of
        ''' LizenzierungLaden. Named arguments keep each value in its right slot.
        ''' </summary>
        Public Shared Function LizenzPruefung(pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLPasswort As String, pstrSQLUser As String, pintModulNr As Integer, ByRef prefLizenzierung As LIC_Check_Interfaces.ILizenzierung) As Boolean
            LizenzPruefung = LizenzPruefung(pParentWindow:=CType(Nothing, Forms.IWin32Window), pstrLicCheckDllDir:=pstrLicCheckDllDir, pstrJETDBDir:=pstrJETDBDir, pstrSQLServer:=pstrSQLServer, pstrSQLPasswort:=pstrSQLPasswort, pstrSQLUser:=pstrSQLUser, pintModulNr:=pintModulNr, prefLizenzierung:=prefLizenzierung)
        End Function

        Public Shared Function LizenzPruefung(pParentWindow As Forms.IWin32Window, pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLPasswort As String, pstrSQLUser As String, pintModulNr As Integer, ByRef prefLizenzierung As LIC_Check_Interfaces.ILizenzierung) As Boolean
            LizenzPruefung = False

            ' Cleared first so the caller gets Nothing when loading fails. After a failed
            ' registration it still holds the loaded component, even though the result is False.
            prefLizenzierung = Nothing

            Try

                'Lizenziert Prüfen
                '+++++++++++++++++

                Dim strErrMsg As String = ""
                prefLizenzierung = LizenzierungLaden(pstrLicCheckDllDir:=pstrLicCheckDllDir, pstrJETDBDir:=pstrJETDBDir, pstrSQLServer:=pstrSQLServer, pstrSQLUser:=pstrSQLUser, pstrSQLPassword:=pstrSQLPasswort, prefstrErrMsg:=strErrMsg)

                ' A load failure is shown with the owner window when one is given, otherwise
                ' without an owner, and the result stays False.
                If String.IsNullOrEmpty(strErrMsg) = False Then
                    If IsNothing(pParentWindow) = False Then
                        Forms.MessageBox.Show(pParentWindow, strErrMsg, "Fehler beim Laden des Lizenz-Moduls", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        Forms.MessageBox.Show(strErrMsg, "Fehler beim Laden des Lizenz-Moduls", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    Exit Function
                End If

                ' The return code drives everything below: 0 lets the module run, a negative value
                ' is shown as an error and a positive one as a warning. Any non-zero code makes
                ' the check fail.
                Dim intModulRegistrieren As Integer = prefLizenzierung.ModulRegistrieren(pintModulNr)

                If String.IsNullOrEmpty(prefLizenzierung.LastError) = False Then
                    Dim strMsg As String = prefLizenzierung.LastError
                    Dim strTitle As String = prefLizenzierung.ModulName(pintModulNr) & " - Lizenzierung"
                    Dim enuIcon As MessageBoxIcon
                    ' A LastError text with code 0 is shown as an information box, and the check
                    ' still returns True.
                    If intModulRegistrieren = 0 Then
                        enuIcon = MessageBoxIcon.Information
                    ElseIf intModulRegistrieren < 0 Then
                        enuIcon = MessageBoxIcon.Error
                    Else
                        enuIcon = MessageBoxIcon.Warning
                    End If

                    If IsNothing(pParentWindow) = False Then
                        Forms.MessageBox.Show(pParentWindow, strMsg, strTitle, MessageBoxButtons.OK, enuIcon)
                    Else
                        Forms.MessageBox.Show(strMsg, strTitle, MessageBoxButtons.OK, enuIcon)
                    End If
                End If

                If intModulRegistrieren <> 0 Then Exit Function

                LizenzPruefung = True
            Catch ex As Exception
                ' Exceptions thrown by the component, for example from ModulRegistrieren or
                ' ModulName, are shown here and the result stays False.
                If IsNothing(pParentWindow) = False Then
                    Forms.MessageBox.Show(pParentWindow, GetErrMsg(ex, True), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    Forms.MessageBox.Show(GetErrMsg(ex, True), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try
        End Function

        ''' <summary>
        ''' This WPF entry point wraps the window's Win32 handle so the WinForms overload can own
        ''' its message boxes. A Nothing window leaves the wrapper Nothing, and the boxes appear
        ''' without an owner.
        ''' </summary>
        Public Shared Function LizenzPruefung(pParentWindow As Window, pstrLicCheckDllDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLPasswort As String, pstrSQLUser As String, pintModulNr As Integer, ByRef prefLizenzierung As LIC_Check_Interfaces.ILizenzierung) As Boolean
            LizenzPruefung = False

            Try
                Dim win32Wrapper1 As Win32WindowWrapper = Nothing
                If IsNothing(pParentWindow) = False Then
                    Dim helper1 As New System.Windows.Interop.WindowInteropHelper(pParentWindow)
                    win32Wrapper1 = New Win32WindowWrapper(helper1.Handle)
                End If

                LizenzPruefung = LizenzPruefung(win32Wrapper1, pstrLicCheckDllDir:=pstrLicCheckDllDir, pstrJETDBDir:=pstrJETDBDir, pstrSQLServer:=pstrSQLServer, pstrSQLPasswort:=pstrSQLPasswort, pstrSQLUser:=pstrSQLUser, pintModulNr:=pintModulNr, prefLizenzierung:=prefLizenzierung)

            Catch ex As Exception
                ' The inner overload catches its own errors, so this handler mainly sees failures
                ' while building the wrapper. It reports them with the WPF MessageBox against the
                ' original window.
                If IsNothing(pParentWindow) = False Then
                    System.Windows.MessageBox.Show(pParentWindow, GetErrMsg(ex, True), "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                Else
                    System.Windows.MessageBox.Show(GetErrMsg(ex, True), "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End Try
        End Function

    End Class

End Namespace
