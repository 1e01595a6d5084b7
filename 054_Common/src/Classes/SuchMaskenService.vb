' Opens the search dialogs of the SuchMasken library, using connection data taken from a
' DataAccess object. The settings object is created once and then reused. Each read refreshes its
' connection fields from DataAccess, so the theme set in the constructor persists while later
' connection changes reach the next search. Each search creates a new mask, returns its result
' string and passes the mask's LastError back through the ByRef parameter.
Imports SuchMasken.Classes
Imports Common.VB.Classes
Imports SuchMasken

Namespace Classes
''' <summary>
''' Klasse zum Instanzieren und Aufrufen der Suchmasken.
''' </summary>
Public Class SuchMaskenService

    Private _DA As DataAccess
    ''' <summary>
    ''' Dereferences _DA on every read, so _DA must be assigned before the first access.
    ''' </summary>
    Private ReadOnly Property Einstellungen As SuchMaskenEinstellungen
        Get
            If IsNothing(_Einstellungen) Then _Einstellungen = New SuchMaskenEinstellungen
            With _Einstellungen
                .DatabasePath = _DA.DatabasePath
                .FirmenNr = _DA.FirmenNr
                .SQLPassword = _DA.Password
                .SQLServer = _DA.Server
                .SQLUser = _DA.User
            End With
            Return _Einstellungen
        End Get
    End Property
    Private _Einstellungen As SuchMaskenEinstellungen

    ''' <summary>
    ''' Initialisiert eine Instanz.
    ''' </summary>
    Public Sub New(pDA As DataAccess, pstrTelerikTheme As String)
        ' This assignment must stay before the Einstellungen access, because the getter reads
        ' connection values from _DA.
        _DA = pDA
        Einstellungen.TelerikTheme = pstrTelerikTheme
    End Sub

    ''' <summary>
    ''' Zeigt die Adress-Suche an.
    ''' </summary>
    ''' <returns>Den Wert aus der markierten Spalte.</returns>
    Public Function AdressSuche(pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As String
        Dim objSuchMaske = New SuchMaskeAdressen(Einstellungen)
        Dim strErgebnis = objSuchMaske.AdressSuche(EnumSettingsDB.Velvelor, "SKUNDE;SLIEFE;SARCHI;SINTER;SADRES", "Adresse suchen", False, "", "", pintBenutzerNr, True, 0)
        prefstrErrMsg = objSuchMaske.LastError
        ' The result is a semicolon-separated list. Each entry that starts with H gets that letter
        ' replaced by S, so "H1234;K55" becomes "S1234;K55". An empty result is returned
        ' unchanged.
        If Not String.IsNullOrEmpty(strErgebnis) Then strErgebnis = String.Join(";", strErgebnis.Split(";"c).Select(Function(strKundenNr) If(Left(strKundenNr, 1) = "H", "S" & Mid(strKundenNr, 2), strKundenNr)))
        Return strErgebnis
    End Function

    ''' <summary>
    ''' Zeigt die Projekt/Reparatur-Suche an.
    ''' </summary>
    ''' <returns>Den Wert aus der markierten Spalte.</returns>
    Public Function ProjektSuche(pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As String
        Dim objSuchMaske = New SuchMaskeProjekteReparaturen(Einstellungen)
        Dim strErgebnis = objSuchMaske.ProjektReparaturSuche(EnumSettingsDB.Velvelor, "Projekt-Suche", False, "", "", True, False, False, False, pintBenutzerNr, "", "", False, False)
        ' Copied out so the caller can tell an empty result apart from a failed search.
        prefstrErrMsg = objSuchMaske.LastError
        Return strErgebnis
    End Function

End Class
End Namespace
