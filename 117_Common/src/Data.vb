Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

''' <summary>
''' Shared loaders that wrap the repositories. On failure each returns Nothing and writes a German
''' error text into the ByRef argument; on success that argument ends empty.
''' </summary>
Public Class Data

    ''' <summary>
    ''' Lädt die Adresse anhand der Kunde-Lieferant-Nr aus der Datenbank
    ''' </summary>
    ''' <param name="pDA">Instanz der DataAccess-Klasse, welche bereits eine Datenbank-Verbindung hat</param>
    ''' <param name="pstrKundenNr">Kunde-Lieferannt-Nummer der Adresse</param>
    ''' <param name="penuAdressgruppe">Typ der Adresse (Kunde oder Lieferant)</param>
    ''' <param name="prefstrErrMsg">Falls ein Fehler beim Laden aufgetreten ist, wird in diesem Parameter die Fehlermeldung mit übergeben</param>
    ''' <returns></returns>
    ''' <remarks>WIN-1865</remarks>
    Public Shared Function GetAdresseByNr(pDA As DataAccess, pstrKundenNr As String, penuAdressgruppe As EnumAdressgruppe,
                                          ByRef prefstrErrMsg As String) As Adresse

        ' Cleared first, so a caller that reuses one variable for several loads never sees an
        ' earlier message after a success.
        prefstrErrMsg = ""

        Dim objRepo As New AdresseRepository(pDA, penuAdressgruppe)

        Dim strErrMsg As String = ""
        Dim objResult As Adresse = objRepo.GetByKundenNr(pstrKundenNr, strErrMsg)

        ' Failure is judged only by the repository's error text. A Nothing result with empty text
        ' is passed through, so callers must test both the return value and prefstrErrMsg.
        If Not String.IsNullOrEmpty(strErrMsg) Then
            ' The enum member name of penuAdressgruppe goes into the text, followed by a blank
            ' line and the repository message.
            prefstrErrMsg = "Fehler beim Laden der " & penuAdressgruppe.ToString & "-Adresse " & pstrKundenNr & " aus der Datenbank" & vbNewLine & vbNewLine & strErrMsg
            Return Nothing
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Lädt den Mitarbeiter anhand der Mitarbeiter-Nr aus der Datenbank
    ''' </summary>
    ''' <param name="pDA">Instanz der DataAccess-Klasse, welche bereits eine Datenbank-Verbindung hat</param>
    ''' <param name="pstrMitarbeiterNr">Mitarbeiter-Nummer der Adresse</param>
    ''' <param name="prefstrErrMsg">Falls ein Fehler beim Laden aufgetreten ist, wird in diesem Parameter die Fehlermeldung mit übergeben</param>
    ''' <returns></returns>
    ''' <remarks>WIN-1866</remarks>
    Public Shared Function GetMitarbeiterByNr(pDA As DataAccess, pstrMitarbeiterNr As String, ByRef prefstrErrMsg As String) As Mitarbeiter

        prefstrErrMsg = ""

        Dim objRepo As New VelvelorMitarbeiterRepository(pDA)

        Dim strErrMsg As String = ""
        Dim objResult As Mitarbeiter = objRepo.GetByNummer(pstrMitarbeiterNr, strErrMsg)

        If Not String.IsNullOrEmpty(strErrMsg) Then
            prefstrErrMsg = "Fehler beim Laden des Mitarbeiters " & pstrMitarbeiterNr & " aus der Datenbank" & vbNewLine & vbNewLine & strErrMsg
            Return Nothing
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Lädt das PRJ-/RVO-Projekt anhand der PRJ-/RVO-Nr aus der Datenbank
    ''' </summary>
    ''' <param name="pDA">Instanz der DataAccess-Klasse, welche bereits eine Datenbank-Verbindung hat</param>
    ''' <param name="pstrPrjRepNr">PRJ-/RVO-Nummer der Adresse</param>
    ''' <param name="pbolReparatur">
    ''' TRUE: RVO-Projekt laden
    ''' FALSE: PRJ-Projekt laden
    ''' </param>
    ''' <param name="prefstrErrMsg">Falls ein Fehler beim Laden aufgetreten ist, wird in diesem Parameter die Fehlermeldung mit übergeben</param>
    ''' <returns></returns>
    ''' <remarks>WIN-1867</remarks>
    Public Shared Function GetProjektByNr(pDA As DataAccess, pstrPrjRepNr As String, pbolReparatur As Boolean,
                                          ByRef prefstrErrMsg As String) As IVormaske

        prefstrErrMsg = ""

        Dim strErrMsg As String = ""
        Dim objResult As IVormaske

        ' When True, the same number string is looked up through the RVO repository; otherwise
        ' through the PRJ repository. Both yield IVormaske.
        If pbolReparatur Then
            Dim objRepo As New RepVormaskeRepository(pDA)
            objResult = objRepo.GetByRepNr(pstrPrjRepNr, strErrMsg)
        Else
            Dim objRepo As New PrjVormaskeRepository(pDA)
            objResult = objRepo.GetByPrjNr(pstrPrjRepNr, strErrMsg)
        End If

        If Not String.IsNullOrEmpty(strErrMsg) Then
            ' For example, repair number 4711 gives "Fehler beim Laden des Reparatur-Projekts 4711
            ' aus der Datenbank". Without pbolReparatur the prefix is dropped.
            prefstrErrMsg = "Fehler beim Laden des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr & " aus der Datenbank" & vbNewLine & vbNewLine & strErrMsg
            Return Nothing
        End If

        Return objResult

    End Function

End Class
