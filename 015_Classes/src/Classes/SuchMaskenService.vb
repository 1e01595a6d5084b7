' Wraps the address and project search dialogs and hands them settings filled from the DataAccess
' connection details. The settings object is created once and reused, but its connection fields
' are copied again from _DA on every access. So _DA must be assigned before Einstellungen is first
' read, as the constructor does.
Imports System.Xml.Serialization
Imports Common.VB.Classes
Imports SuchMasken
Imports SuchMasken.Classes


Namespace Classes
Public Class SuchMaskenService
  Private _DA As DataAccess
  Private _Einstellungen As SuchMaskenEinstellungen
  Private ReadOnly Property Einstellungen() As SuchMaskenEinstellungen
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
  Public Sub New(pDA As DataAccess, pstrTelerikTheme As String)
    _DA = pDA
    Einstellungen.TelerikTheme = pstrTelerikTheme
  End Sub
  ''' <summary>
  ''' KundenNr wird als Rückgabe erwartet
  ''' </summary>
  Public Function AdressSuche(pintBenutzerNr As Integer, ByRef prefstrErrMsg As string) As String
    Dim AdresseSuche As New SuchMaskeAdressen(Einstellungen)
    Dim strReturn As String = AdresseSuche.AdressSuche(EnumSettingsDB.Velvelor, "SKUNDE;SLIEFE;SARCHI;SINTER;SADRES", "Adresse suchen", False, "", "", pintBenutzerNr, True, 0)
    ' The dialog's last error is passed back through the ByRef argument even when a result is
    ' returned.
    prefstrErrMsg = AdresseSuche.LastError
    If Not String.IsNullOrEmpty(strReturn) Then
      ' Every returned number starting with "H" has that letter replaced by "S", so "H1001;K7"
      ' becomes "S1001;K7". Empty results skip this step and are returned as they are.
      Dim liste = strReturn.Split(CChar(";")).Select(Function(strKundenNr) If(Left(strKundenNr, 1) = "H", "S" & Mid(strKundenNr, 2), strKundenNr))
      strReturn = String.Join(";", liste)
    End If
    Return strReturn
  End Function
  ''' <summary>
  ''' Projekt-Nr wird als Rückgabe, in der Form "ProjektNr. SerialNr." erwartet.
  ''' </summary>
  Public Function ProjektSuche(pintBenutzerNr As Integer, ByRef prefstrErrMsg As string) As String
    Dim ProjektSucheMaske As New SuchMaskeProjekteReparaturen(Einstellungen)
    Dim bolIstAuftragsnummern As Boolean = False
    Dim strReturn As String = ProjektSucheMaske.ProjektReparaturSuche(EnumSettingsDB.Velvelor, "Projekt-Suche", False, "", "", True, False, False, bolIstAuftragsnummern, pintBenutzerNr, "", "", False, False, 0)
    prefstrErrMsg = ProjektSucheMaske.LastError
    Return strReturn
  End Function
End Class
End Namespace
