' Wraps three search dialogs (addresses, employees, projects/repairs) behind one shared instance
' that holds a user number, a settings-database selection and one settings object. Each search
' method first validates the two selectors and then builds a fresh mask object around the shared
' settings object. It runs that mask's search and checks its LastError. On error it shows a
' message box and returns an empty string; otherwise it returns the result, which the address
' search also rewrites entry by entry.
Imports Common.VB.Interfaces
Imports SuchMasken.Classes

Namespace Classes

    ''' <summary>
    ''' Den SuchMaskenService als Singleton verwenden
    ''' </summary>
    Public Class SuchMaskenService

#Region "Private members"

        ''' <summary>
        ''' BenutzerNr and SettingsDB must be set before any search, because ValidateProperties
        ''' rejects 0 and EnumSettingsDB.None. Unlike AppSettings, these setters raise no change
        ''' notification.
        ''' </summary>
        Private _BenutzerNr As Integer
        ''' <summary>
        ''' Created only in the private constructor and handed to every mask the search methods
        ''' build, so all searches share this one settings object; the property exposes it
        ''' read-only.
        ''' </summary>
        Private _Einstellungen As SuchMasken.Classes.SuchMaskenEinstellungen
        Private _SettingsDB As SuchMasken.EnumSettingsDB

#End Region

#Region "Public Properties"

        ''' <summary>BenutzerNr</summary>
        Public Property BenutzerNr() As Integer
            Get
                Return _BenutzerNr
            End Get
            Set(value As Integer)
                _BenutzerNr = value
            End Set
        End Property

        ''' <summary>Einstellungen</summary>
        Public ReadOnly Property Einstellungen As SuchMasken.Classes.SuchMaskenEinstellungen
            Get
                Return _Einstellungen
            End Get
        End Property

#End Region

#Region "Singleton"

        ''' <summary>
        ''' Created lazily on the first read of Instance and then reused for every later call.
        ''' </summary>
        Private Shared _Instance As SuchMaskenService

        ''' <summary>Use only this Singleton</summary>
        Public Shared ReadOnly Property Instance() As SuchMaskenService
            Get
                If IsNothing(_Instance) Then
                    _Instance = New SuchMaskenService()
                End If
                Return _Instance
            End Get
        End Property

        ''' <summary>Use only this Singleton</summary>
        Private Sub New()
            ' The constructor is private, so Instance is the only way to obtain the service and
            ' its settings object.
            _Einstellungen = New SuchMasken.Classes.SuchMaskenEinstellungen()
        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>SettingsDB</summary>
        Public Property SettingsDB() As SuchMasken.EnumSettingsDB
            Get
                Return _SettingsDB
            End Get
            Set(value As SuchMasken.EnumSettingsDB)
                _SettingsDB = value
            End Set
        End Property

#End Region

#Region "Such-Methoden"

        ''' <summary>Adress-Suche durchführen</summary>
        ''' <returns></returns>
        Public Function AdressSuche(pbolMutliSelection As Boolean) As String

            ' Throws InvalidOperationException before any mask is created if either selector is
            ' still unset.
            ValidateProperties()

            Dim objSuchMaskeAdressen As New SuchMasken.Classes.SuchMaskeAdressen(Me._Einstellungen)
            ' The semicolon-separated argument lists the address groups the mask offers; the CTRL
            ' hint text is passed only in multi-selection mode, otherwise an empty hint.
            Dim strResult As String = objSuchMaskeAdressen.AdressSuche(SettingsDB, "SKUNDE;SLIEFE;SARCHI;SINTER;SADRES", "Adresse suchen", pbolMutliSelection, "",
             If(pbolMutliSelection, "Bei gehaltener STRG-Taste können mehrere Einträge ausgewählt werden.", ""), BenutzerNr, True, 0)

            ' A non-empty LastError wins over strResult: the caller gets an empty string, the same
            ' value as an empty selection, and only the message box shows the details.
            If Not String.IsNullOrEmpty(objSuchMaskeAdressen.LastError) Then
                Dim strErrorMsg As String = "Fehler bei der Adress-Suche"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strErrorMsg, "Fehlermeldung", strErrorMsg & vbNewLine & vbNewLine & objSuchMaskeAdressen.LastError, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
                AdressSuche = String.Empty
            Else
                '
                'Das Ergebnis der Adressuche besteht aus den Kundennummern, welche
                'vor der AdressUmwandlung noch 'S' vorangestellt haben.
                If (Not String.IsNullOrEmpty(strResult)) Then
                    Dim strNr As String()
                    ' Multi-selection returns several entries joined by semicolons, so each one is
                    ' rewritten separately.
                    strNr = strResult.Split(";"c)
                    For i As Integer = 0 To strNr.Count() - 1 Step 1
                        ' For example, "H1111,Kunde;S2222,Lief" becomes "S1111,Kunde" and
                        ' "S2222,Lief", then "S1111" and "S2222", and is joined to "S1111;S2222".
                        Dim strNummer As String = strNr(i)
                        '
                        'Überprüfung ob es ein Kunder *H... ist.
                        If (Left(strNummer, 1) = "H") Then strNummer = "S" & Mid(strNummer, 2)
                        '
                        'Info in der Kundennr steht zB. S1111,Kunde
                        strNummer = Left(strNummer, strNummer.IndexOf(","))
                        ' Writing back into the same array slot keeps the entries in their
                        ' original order for the Join below.
                        strNr(i) = strNummer
                    Next
                    strResult = String.Join(";", strNr)
                End If
                ' An empty strResult skips the rewrite and is returned unchanged.
                AdressSuche = strResult
            End If

        End Function

        ''' <summary>Mitarbeiter-Suche durchführen</summary>
        ''' <returns></returns>
        Public Function MitarbeiterSuche(pbolMutliSelection As Boolean) As String

            ValidateProperties()

            Dim objSuchMaskeMitarbeiter As New SuchMasken.Classes.SuchMaskeMitarbeiter(Me._Einstellungen)
            ' The result string is returned as delivered by the mask, without the per-entry
            ' rewriting done in AdressSuche.
            Dim strResult As String = objSuchMaskeMitarbeiter.MitarbeiterSuche(SettingsDB, "Mitarbeiter suchen", pbolMutliSelection, "",
             If(pbolMutliSelection, "Bei gehaltener STRG-Taste können mehrere Einträge ausgewählt werden.", ""), BenutzerNr, False, 0)

            ' Same error contract as AdressSuche: details go to the message box, and the caller
            ' only sees an empty string.
            If Not String.IsNullOrEmpty(objSuchMaskeMitarbeiter.LastError) Then
                Dim strErrorMsg As String = "Fehler bei der Mitarbeiter-Suche"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strErrorMsg, "Fehlermeldung", strErrorMsg & vbNewLine & vbNewLine & objSuchMaskeMitarbeiter.LastError, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
                MitarbeiterSuche = String.Empty
            Else
                MitarbeiterSuche = strResult
            End If

        End Function

        ''' <summary>Projekt-/Reparatur-Suche durchführen</summary>
        ''' <returns></returns>
        Public Function ProjektReparaturSuche(pbolMutliSelection As Boolean, pstrAdressgruppeKuerzel As String,
                                              pstrKundenNr As String) As String

            ValidateProperties()

            ' Like the other searches, this builds a new mask per call, so no mask state survives
            ' between searches except the shared settings object.
            Dim objSuchMaskeProjektReparatur As New SuchMasken.Classes.SuchMaskeProjekteReparaturen(Me._Einstellungen)
            Dim bolKeineDatensatzVorhanden As Boolean = False
            ' pbolNurFürAktKunde is True only when pstrKundenNr is non-empty.
            Dim strResult As String = objSuchMaskeProjektReparatur.ProjektReparaturSuche(SettingsDB, "Projekt-/Reparatur-Suche", pbolMutliSelection, "",
             If(pbolMutliSelection, "Bei gehaltener STRG-Taste können mehrere Einträge ausgewählt werden.", ""), True, True, True, bolKeineDatensatzVorhanden, BenutzerNr,
                pstrAdressgruppeKuerzel, pstrKundenNr, pbolNurFürAktKunde:=Not String.IsNullOrEmpty(pstrKundenNr), pbolDirektAnzeigen:=False)

            ' Errors from the project/repair mask are reported the same way, with a title naming
            ' this search.
            If Not String.IsNullOrEmpty(objSuchMaskeProjektReparatur.LastError) Then
                Dim strErrorMsg As String = "Fehler bei der Projekt-/Reparatur-Suche"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strErrorMsg, "Fehlermeldung", strErrorMsg & vbNewLine & vbNewLine & objSuchMaskeProjektReparatur.LastError, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.[Error], System.Windows.MessageBoxResult.None)
                ProjektReparaturSuche = String.Empty
            Else
                ProjektReparaturSuche = strResult
            End If

        End Function

#End Region

#Region "Helper methods"

        ''' <summary>
        ''' Überprüfen ob die erforderlichen Eigenschaften gesetzt wurden
        ''' </summary>
        Private Sub ValidateProperties()
            ' SettingsDB is checked first, so when both selectors are missing the exception names
            ' SettingsDB.
            If (Me.SettingsDB = SuchMasken.EnumSettingsDB.None) Then Throw New InvalidOperationException("Die SettingsDB-Property wurde nicht eingestellt.")
            ' Zero is treated as "not set", so a user number of 0 can never run a search.
            If (BenutzerNr = 0) Then Throw New InvalidOperationException("Die BenutzerNr-Property wurde nicht eingestellt.")
        End Sub

#End Region

    End Class

End Namespace
