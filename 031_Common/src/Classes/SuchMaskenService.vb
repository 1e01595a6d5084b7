' Opens an address search mask from the SuchMasken library with connection data taken from a
' DataAccess object and returns the chosen customer numbers as a semicolon-separated string.
Namespace Classes
    Public Class SuchMaskenService

        Private _DA As Common.VB.Classes.DataAccess
        Private _Einstellungen As SuchMasken.Classes.SuchMaskenEinstellungen

        ''' <summary>
        ''' The settings object is created once, but connection data is copied from _DA on every
        ''' read, so later changes to the DataAccess object reach the next search.
        ''' </summary>
        Private ReadOnly Property Einstellungen As SuchMasken.Classes.SuchMaskenEinstellungen
            Get
                If IsNothing(_Einstellungen) Then
                    _Einstellungen = New SuchMasken.Classes.SuchMaskenEinstellungen()
                End If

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

        Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess, ByVal pstrTelerikTheme As String)
            ' _DA must be set before Einstellungen is read, because the getter copies from it.
            _DA = pDA
            Einstellungen.TelerikTheme = pstrTelerikTheme
        End Sub

        Public Function AdressSuche(ByVal pstrAdressgruppe As String, ByRef prefstrErrMsg As String) As String
            Dim suchMaske As New SuchMasken.Classes.SuchMaskeAdressen(Einstellungen)
            Dim strErgebnis As String = suchMaske.AdressSuche(CType(4, SuchMasken.EnumSettingsDB), pstrAdressgruppe, "Adresse suchen", False, "", "", 0, True, 0)

            prefstrErrMsg = suchMaske.LastError

            If Not String.IsNullOrEmpty(strErgebnis) Then
                Dim strTrenner As String = ";"
                Dim astrKundenNr As String() = strErgebnis.Split(";"c)

                ' Numbers starting with H are rewritten to start with S, e.g. "H1001;K2002"
                ' becomes "S1001;K2002".
                strErgebnis = String.Join(strTrenner, astrKundenNr.Select(Function(strKundenNr As String) If(Left(strKundenNr, 1) = "H", "S" & Mid(strKundenNr, 2), strKundenNr)))
            End If

            Return strErgebnis
        End Function
    End Class
End Namespace
