' Opens the address search dialog of the SuchMasken library for a user and returns the chosen
' customer numbers as a semicolon-separated string. The library's settings object is created once
' and reused. Its connection fields are refilled from the DataAccess on every access, while the
' theme is stored in it once by the constructor.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports SuchMasken


Namespace Classes
    Public Class SuchMaskenService
        Private _DA As Common.VB.Classes.DataAccess
        Private _Einstellungen As SuchMasken.Classes.SuchMaskenEinstellungen
        ''' <summary>
        ''' Because the fields are refreshed on each read, a later change of company number or
        ''' server on the DataAccess is seen by the next search. TelerikTheme is not touched here,
        ''' so it keeps the value set in the constructor.
        ''' </summary>
        Private ReadOnly Property Einstellungen As SuchMasken.Classes.SuchMaskenEinstellungen
            Get
                If (IsNothing(_Einstellungen)) Then
                    _Einstellungen = New SuchMasken.Classes.SuchMaskenEinstellungen()
                End If

                With _Einstellungen
                    .DatabasePath = _DA.DatabasePath
                    .FirmenNr = _DA.FirmenNr
                    .SQLPassword = _DA.Password
                    .SQLServer = _DA.Server
                    .SQLUser = _DA.User
                End With

                Return (_Einstellungen)

            End Get
        End Property

        Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess, ByVal pstrTelerikTheme As String)
            _DA = pDA
            ' Must come after _DA is assigned, since the getter reads from it.
            Einstellungen.TelerikTheme = pstrTelerikTheme

        End Sub

        Public Function AdressSuche(pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As String

            Dim sucAdressen As SuchMasken.Classes.SuchMaskeAdressen = _
             New SuchMasken.Classes.SuchMaskeAdressen(Einstellungen)

            Dim strErgebnis As String = sucAdressen.AdressSuche(EnumSettingsDB.WinTelefonie, "SKUNDE;SLIEFE;SARCHI;SINTER;SADRES", "Adresse suchen", False, "", "", pintBenutzerNr, True, 0)

            ' LastError is copied unconditionally, replacing whatever message the caller passed
            ' in.
            prefstrErrMsg = sucAdressen.LastError

            If (Not (String.IsNullOrEmpty(strErgebnis))) Then
                ' Each entry starting with H has that letter replaced by S, and other entries are
                ' kept: "H100;S200" becomes "S100;S200". Empty entries pass unchanged, since Left
                ' of an empty string is empty.
                strErgebnis = String.Join(";", strErgebnis.Split(";"c).Select(Function(strKundenNr)
                                                                                  Return If(Left(strKundenNr, 1) = "H", "S" & Mid(strKundenNr, 2), strKundenNr)
                                                                              End Function))
            End If

            Return (strErgebnis)

        End Function

    End Class

End Namespace
