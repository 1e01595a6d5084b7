Imports System.Runtime.InteropServices

''' <summary>
''' The numeric constants below must keep the values the native library uses. They are not always
''' contiguous: LVART jumps from 9 to 16, and several groups use 0 for "not defined".
''' </summary>
Friend Module MwmOnrmXml

    '--- MWMONRMXML -------------------------------------------------------------
    Friend Const MWMONRMXML_LVART_ENTWURF As Short = 1
    Friend Const MWMONRMXML_LVART_KOSTENSCHAETZ As Short = 2
    Friend Const MWMONRMXML_LVART_AUSSCHREIBUNG As Short = 3
    Friend Const MWMONRMXML_LVART_ANGEBOT As Short = 4
    Friend Const MWMONRMXML_LVART_ALTERNATIVANGEBOT As Short = 5
    Friend Const MWMONRMXML_LVART_ABAENDERANGEBOT As Short = 6
    Friend Const MWMONRMXML_LVART_VERTRAG As Short = 7
    Friend Const MWMONRMXML_LVART_ABRECHNUG As Short = 8
    Friend Const MWMONRMXML_LVART_ZUSATZANGEBOT As Short = 9
    Friend Const MWMONRMXML_LVART_LB As Short = 16

    '--- MWMONRMXML -------------------------------------------------------------
    Friend Const MWMONRMXML_GLIED_HG As Short = 1
    Friend Const MWMONRMXML_GLIED_OG As Short = 2
    Friend Const MWMONRMXML_GLIED_LG As Short = 3
    Friend Const MWMONRMXML_GLIED_POSFREI As Short = 4

    '--- MWMONRMXML -------------------------------------------------------------
    Friend Const MWMONRMXML_TYP_LV As Short = 1
    Friend Const MWMONRMXML_TYP_HG As Short = 2
    Friend Const MWMONRMXML_TYP_OG As Short = 3
    Friend Const MWMONRMXML_TYP_LG As Short = 4
    Friend Const MWMONRMXML_TYP_ULG As Short = 5
    Friend Const MWMONRMXML_TYP_UNGETEILTEPOS As Short = 6
    Friend Const MWMONRMXML_TYP_GRUNDTEXT As Short = 7
    Friend Const MWMONRMXML_TYP_FOLGEPOS As Short = 8
    Friend Const MWMONRMXML_TYP_POS As Short = 9

    '--- MWMONRMXML -------------------------------------------------------------
    Friend Const MWMONRMXML_PREISERST_NOTDEFINED As Short = 0
    Friend Const MWMONRMXML_PREISERST_ANGEBOT As Short = 1
    Friend Const MWMONRMXML_PREISERST_NA As Short = 2

    '--- MWMONRMXML -------------------------------------------------------------
    Friend Const MWMONRMXML_POSART_NOTDEFINED As Short = 0
    Friend Const MWMONRMXML_POSART_NORMAL As Short = 1
    Friend Const MWMONRMXML_POSART_NORMAL_VARIANTE As Short = 2
    Friend Const MWMONRMXML_POSART_WAHL As Short = 3
    Friend Const MWMONRMXML_POSART_EVENTUAL As Short = 4

    '--- MWMONRMXML -------------------------------------------------------------
    Friend Const MWMONRMXML_TEXTTYP_NATIVE As Short = 1
    Friend Const MWMONRMXML_TEXTTYP_PLAINASCII As Short = 2

    '--- MWMONRMXML -------------------------------------------------------------
    Friend Const MWMONRMXML_GRAFIK_NOTDEFINED As Short = 0
    Friend Const MWMONRMXML_GRAFIK_JPEG As Short = 1
    Friend Const MWMONRMXML_GRAFIK_GIF As Short = 2
    Friend Const MWMONRMXML_GRAFIK_PNG As Short = 3

    '--- MWMONRMXML -------------------------------------------------------------
    Friend Const MWMONRMXML_ERRTYP_SYNTAX As Short = 1
    Friend Const MWMONRMXML_ERRTYP_ERROR As Short = 2
    Friend Const MWMONRMXML_ERRTYP_FATAL As Short = 3

    '=== Typedefs ===============================================================

    <StructLayout(LayoutKind.Sequential, pack:=4, CharSet:=CharSet.Unicode)>
    Public Structure MwmOnrmXmlDouble
        ''' <summary>
        ''' This pairs a value with a presence flag, so an absent number can be told apart from 0.0.
        ''' With Pack 4 the structure is 12 bytes (8 for the Double, 4 for the flag). At the default
        ''' packing it would be 16. It is nested in most other structures and in the fixed arrays,
        ''' so changing its packing or field order shifts every later field on the native side.
        ''' </summary>
        Public dftVal As Double                 '--- Wert einer Double-Variablen
        Public bNotEmpty As Integer             '--- Double-Wert vorhanden (nicht leer)
    End Structure

    ' <summary>Container mit Adresseninformation</summary>
    <StructLayout(LayoutKind.Sequential, pack:=4, CharSet:=CharSet.Unicode)>
    Public Structure MwmOnrmXmlAdresse
        ''' <summary>
        ''' These flags are Integer rather than Boolean so they stay 4 bytes, matching a C BOOL. By
        ''' the field's own comment, 0 marks the container as empty.
        ''' </summary>
        Public bNotEmpty As Integer        '--- Container leer (bNotEmpty=False) ?=?
        '--- Inhalt des Satzes:
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szStrasse As String      '--- Straßenname einschließlich Hausnummer} Adresse =:= Straße
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szOrt As String          '--- Ort } Adresse =:= PLZ/Ort
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=10 + 1)> Public szPLZ As String         '--- Postleitzahl} Adresse =:= PLZ/Ort
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=3 + 1)> Public szLand As String         '--- Land 3Adresse =:= Land
    End Structure

    <StructLayout(LayoutKind.Sequential, pack:=4, CharSet:=CharSet.Unicode)>
    Public Structure MwmOnrmXmlKommunikation
        Public bNotEmpty As Integer        '--- Container leer (bNotEmpty=False) ?=?

        '--- Inhalt des Satzes Kommunikation:
        Public Adresse As MwmOnrmXmlAdresse   '--- Kapselung Snippet
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=30 + 1)> Public szTelefon As String        '--- Telefon
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=30 + 1)> Public szFax As String            '--- Telefax
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=80 + 1)> Public szEMail As String          '--- E-Mail
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=255 + 1)> Public szWWW As String            '--- WWW
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=80 + 1)> Public szZusatzInfo As String         '--- Zusätzliche Informationen
    End Structure

    <StructLayout(LayoutKind.Sequential, pack:=4, CharSet:=CharSet.Unicode)>
    Public Structure MwmOnrmXmlKontakt
        Public bNotEmpty As Integer        '--- Container leer (bNotEmpty=False) ?=?
        '--- Inhalt des Satzes Kontakt:
        Public bFirma As Integer                        '--- Anbieter/Auftraggeber =:= Firma
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szName As String        '--- Kontakt =:= Nachname
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szVorname As String     '--- Kontakt =:= Vorname

        Public Kom As MwmOnrmXmlKommunikation               '--- Telefon, Telefax, E-Mail, WWW, Zusatzinfos
        '--- Kontaktperson:
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szKPName As String              '--- => Kapselung Snippet}  Kontakt =:= Kontaktperson
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szKPVorname As String           '--- => Kapselung Snippet} Kontakt =:= Kontaktperson
        Public KPKom As MwmOnrmXmlKommunikation             '--- => Kapselung Snippet}
    End Structure

    <StructLayout(LayoutKind.Sequential, pack:=4, CharSet:=CharSet.Unicode)>
    Public Structure MwmOnrmXmlLbKenndaten
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szBezeichnung As String        '--- =:= Name
        Public konHerausgeber As MwmOnrmXmlKontakt           '--- Abgeber des Leistungsbuches
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=10 + 1)> Public szKenung As String             '--- =:= ID-Code
        Public nVersionNr As Integer                          '--- =:= Edition
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=10 + 1)> Public szVersionsDatum As String      '--- =:= Bearbeitungsstand
        Public bFreigegeben As Integer                        '--- =:= Freigabenachweis bekannt
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=512 + 1)> Public szDownloadURL As String       '--- =:= Download-URL (nur wenn nicht direkt im LB vorhanden)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szBezTeilAusgabe As String     '--- Zusätzliche Bezeichnung bei Teilausgabe des LBs
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=3 + 1)> Public szCheck As String               '--- Struktur "korrekt" initialisiert und gefüllt ?=?
    End Structure

    ''' <summary>
    ''' No Pack is given here. No member, including those inside the nested Kontakt, Kommunikation
    ''' and Adresse structures, needs more than 4-byte alignment, so the layout comes out the same
    ''' as with Pack 4. Adding a Double or MwmOnrmXmlDouble field directly would change that.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure MwmOnrmXmlHeader
        ''' <summary>
        ''' This takes one of the MWMONRMXML_LVART_* values, and wLvGliederung takes one of the
        ''' MWMONRMXML_GLIED_* values.
        ''' </summary>
        Public wLvArt As Short                          '--- LV-Art} Datei =:= Wettbewerbsart (Kopfsatz)
        Public wLvGliederung As Short                   '--- Ausprägung der Nummernvergabe im LV} Datei =:= Wettbewerbsart (Kopfsatz)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=12 + 1)> Public szOzMaske As String         '--- OZ-Maske} Datei =:= Wettbewerbsart (Kopfsatz)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=19 + 1)> Public szMDErstelltAm As String     '--- Erstellung am} Datei =:= Wettbewerbsart (Kopfsatz)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szMDDateiname As String      '--- Dateiname ohne Pfad und Erweiterung} Datei =:= Wettbewerbsart (Kopfsatz)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szMDProgrammSystem As String '--- Erstellungssystem} Datei =:= Wettbewerbsart (Kopfsatz)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szMDProgrammVersion As String
        '--- Beschreibung des Inhaltes der Positionssätze
        Public bZNAufSummen As Integer                  '--- ist eine Rechnung aufgrund von Summen erlaubt ?=?}
        Public bZNAufPreisanteile As Integer            '--- ist eine Rechnung aufgrund von Preisanteilen erlaubt ?=?}
        '--- Beschreibung, wo bei der Rechnungserstellung, Summen gezogen werden können
        Public bZNAufLVSumme As Integer                 '--- ist eine Rechnung aufgrund der Summe über das gesamte LV erlaubt ?=?}
        Public bZNAufHGSumme As Integer                 '--- ist eine Rechnung aufgrund einer HG-Zwischensumme erlaubt ?=?}
        Public bZNAufOGSumme As Integer                 '--- ist eine Rechnung aufgrund einer OG-Zwischensumme erlaubt ?=?}
        Public bZNAufLGSumme As Integer                 '--- ist eine Rechnung aufgrund einer LG-Zwischensumme erlaubt ?=?}
        Public bZNAufULGSumme As Integer                '--- ist eine Rechnung aufgrund einer Zwischensumme aus ungeteilten Positionen erlaubt ?=?}
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szKDLvCode As String        '--- } LV-Daten LvKopfdaten LvKopfdaten =:= LV-Code
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szKDVorhaben As String      '--- } LV-Daten LvKopfdaten LvKopfdaten =:= Vorhaben
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szKDLvBez As String         '--- } LV-Daten LvKopfdaten LvKopfdaten =:= LV_Bezeichnung
        Public konKDAG As MwmOnrmXmlKontakt                 '--- } LV-Daten LvKopfdaten KontaktAG => : vlnr=4}
        Public konKDVergStelle As MwmOnrmXmlKontakt         '--- } LV-Daten LvKopfdaten KontaktVerg => : vlnr=36}
        Public konKDLvErsteller As MwmOnrmXmlKontakt        '--- } LV-Daten LvKopfdaten KontaktLvErste => : vlnr=37}
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=10 + 1)> Public szKDBearbeitungsstand As String '--- } LV-Daten LvKopfdaten LvKopfdaten =:= Bearbeitungsstand
        Public bKDPreisanteile As Integer                       '--- } LV-Daten LvKopfdaten LvKopfdaten =:= Anzahl Preisanteile
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=10 + 1)> Public szKDPreisanteil1 As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=10 + 1)> Public szKDPreisanteil2 As String
        ''' <summary>
        ''' The currency code is 3 characters plus the null. Any longer text does not fit the field.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=3 + 1)> Public szKDWKZ As String             '--- } LV-Daten LvKopfdaten LvKopfdaten =:= Kurzzeichen der verwendeten Währung (s. Preisbasis).
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=10 + 1)> Public szKDPreisbasis As String       '--- } LV-Daten LvKopfdaten LvKopfdaten =:= Preisbasis, Bezugsdatum der angegebenen Preise (Monat/Jahr). Diese entspricht dem Stand des Bundeslohntarifs.
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=19 + 1)> Public szKDAngebotsfrist As String
        Public konKDAN As MwmOnrmXmlKontakt                 '--- } LV-Daten LvKopfdaten KontaktBieter => : vlnr=34}
        Public nKDBieterNr As Integer                       '--- } LV-Daten LvKopfdaten LvKopfdaten =:= Bieter-Nr.
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szKDAuftragsCode As String   '--- } LV-Daten LvKopfdaten LvKopfdaten =:= KOSI Auftrags-Code
        Public nKDAltAngebotsNr As Integer                  '--- } LV-Daten LvKopfdaten LvKopfdaten =:= Vorhergehendes Angebot-Nr. (wenn es dazu ein Alternativangebot geben sollte)} Datei =:= Wettbewerbsart (Kopfsatz)
        Public nKDAbaendAngebotsNr As Integer               '--- } LV-Daten LvKopfdaten LvKopfdaten =:= Änderungsangebots-Nr.
        Public nKDZusatzAngebotsNr As Integer               '--- } LV-Daten LvKopfdaten LvKopfdaten =:= Zusatzangebots-Nr.
        Public nObjects As Integer                          '--- Gesamtzahl der im Satz enthaltenen Objekte
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=3 + 1)> Public szCheck As String             '--- Struktur "korrekt" initialisiert und gefüllt ?=?}
    End Structure

    ''' <summary>
    ''' This uses MwmOnrmXmlBetrag, which is declared below. Declaration order between structures
    ''' does not matter in VB, but the field order inside each structure is the native layout.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4, CharSet:=CharSet.Unicode)> Public Structure MwmOnrmXmlGruppensumme
        Public bNotEmpty As Integer        '--- Container leer (bNotEmpty=False) ?=?}
        Public btgSumme As MwmOnrmXmlBetrag   '--- Gruppensumme =:= ?Geb
        Public dblNAProzP1 As MwmOnrmXmlDouble '--- => => @NAProzP1 !=!}
        Public dblNAProzP2 As MwmOnrmXmlDouble '--- => => @NAProzP2 !=!}
        Public dblNAProz As MwmOnrmXmlDouble        '--- NachlassProzent =:= Gesamt
        Public btgNAErgebnis As MwmOnrmXmlBetrag      '--- Nachlässe gesamt =:= ?Geb
        Public btgSummeInklNA As MwmOnrmXmlBetrag        '--- => Kapselung =:=>}
    End Structure

    ''' <summary>
    ''' The size is 4 for the flag plus 3 × 12 for the three doubles, so 40 bytes. Gruppensumme
    ''' holds three of these.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4, CharSet:=CharSet.Unicode)> Public Structure MwmOnrmXmlBetrag
        Public bNotEmpty As Integer
        Public dblGesamt As MwmOnrmXmlDouble       '--- Gesamtbetrag als Double-Wert
        Public dblPreisanteil1 As MwmOnrmXmlDouble     '--- => Kapselung =:=>
        Public dblPreisanteil2 As MwmOnrmXmlDouble     '--- => Kapselung =:=>
    End Structure

    <StructLayout(LayoutKind.Sequential, Pack:=4, CharSet:=CharSet.Unicode)> Public Structure MwmOnrmXmlPosition
        Public wType As Short                           '--- Positionstyp
        Public wPreiserstellungsverfahren As Short      '--- Preiserstellungsverfahren (KoStenanschlag = 1, Angebot = 2, Nebenangebot = 3, Abternativangebot = 4, Abänderungsangebot = 5)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=12 + 1)> Public szOz As String                    '--- OZ-Anzeige} posnr =:= OZ-Anzeige (Position, Folgeposition, Langtextposition)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=19 + 1)> Public szOzFormatted As String           '--- OZ-Anzeige (formatiert)} posnr =:= OZ (Position)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Public szKurzText As String             '--- Positionsbezeichnung} kurztext =:= Kurztexte Position, Folgeposition, Variation}
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=10 + 1)> Public szKurzTextLuecke As String        '--- } kurztext_luecke Kurztexte Position, Folgeposition, Variation
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=3 + 1)> Public szEinheit As String               '--- Einheit} posnr =:= Einheit (Position)
        Public wPosArt As Short                          '--- Positionsart } posnr =:= Positionsart (Position)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=2 + 1)> Public szZZ As String                     '--- Zieloperatorinformation } posnr =:=  (Variante)
        Public nVariante As Integer                  '--- Nummer der Variante (> 0 als Varianteninformation im Kurztext) } posnr =:=  (Variante)
        Public bWesentlichePosition As Integer        '--- (nur Position, Folgeposition}
        Public bGarantierteAngebotsSumme As Integer '--- Garnantierte Angebotssumme} slvnetto =:= Garantierte Angebotssumme (Position, ) Variation additiv
        Public nTeilAngebotsKz As Integer
        '--Teilangebotskennzeichen (Position)
        Public nLeistungsTeil As Integer             '--- (nur Position, Folgeposition und Variation}
        Public nTeilSummenKz As Integer             ' (*)} slvnetto =:= Teilsummenkennzeichen (Position)
        Public dblLvMenge As MwmOnrmXmlDouble                    '--- Leistungsverzeichnis Menge (Position, ) Variation additiv
        Public bNichtAngeboten As Integer            '--- Nicht Angeboten
        Public btgEP As MwmOnrmXmlBetrag                    '--- Einheitspreis

        ''' <summary>
        ''' Dim inside a Structure declares a Public field. These fields are part of the marshalled
        ''' layout just like the Public ones, so their position and type must not change.
        ''' </summary>
        Dim dblGP As MwmOnrmXmlDouble                             '--- Gesamtpreis (Vorauswahl für spätere Berechnungen Angebot und Abrechnung, Position)
        Dim dblUSTProz As MwmOnrmXmlDouble                 '--- =:= USt.%-Satz
        Dim grpsum As MwmOnrmXmlGruppensumme
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=3 + 1)> Public szCheck As String                     '--- Struktur "korrekt" initialisiert und gefüllt ?=?
    End Structure

    <StructLayout(LayoutKind.Sequential, Pack:=4, CharSet:=CharSet.Unicode)> Public Structure OENORMTEXT
        ''' <summary>
        ''' Unlike the other strings, this size has no +1. The 1000 characters include the
        ''' terminating null, so at most 999 characters of text come back per call.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=1000)> Friend sText As String
    End Structure

    <StructLayout(LayoutKind.Sequential, Pack:=4, CharSet:=CharSet.Unicode)> Public Structure MwmOnrmXmlError
        ''' <summary>
        ''' This holds one of the MWMONRMXML_ERRTYP_* values, 1 to 3.
        ''' </summary>
        Dim wType As Short                          '--- Syntax, Error, Fatal Error
        ''' <summary>
        ''' This is 1024 characters including the terminating null, so 1023 characters of message
        ''' text at most.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=1024)> Dim szText As String                    '--- Fehlermeldung (sehr langer String)
        Dim nLineNr As Integer                      '--- Zeilennummer, in der der Fehler aufgetreten ist
        Dim nColNr As Integer                       '--- Spaltennummer, an der der Fehler aufgetreten ist
    End Structure

    <StructLayout(LayoutKind.Sequential, Pack:=4, CharSet:=CharSet.Unicode)> Public Structure MwmOnrmXmlGesamtsumme
        Dim dblSummeLV As MwmOnrmXmlDouble                                '--- Netto-Summe des gesamten LVs
        Dim dblSummeNA As MwmOnrmXmlDouble                                '--- Netto-Nachlaesses des gesamten LVs
        Dim dblGesamtPreis As MwmOnrmXmlDouble                            '--- Gesamtpreis des gesamten LVs
        Dim nUSTAnteile As Integer                                  '--- Anzahl der USt-Anteile
        Dim dblUSTProz As MwmOnrmXmlDouble                           '--- USt-Prozent des gesamten LVs, falls vorhanden
        Dim dblUSTBetrag As MwmOnrmXmlDouble                              '--- USt-Betrag des gesamten LVs
        ''' <summary>
        ''' Each array is marshalled inline as exactly 10 elements of 12 bytes, so 120 bytes per
        ''' array. The length given in sizeconst must stay 10 for the later fields to keep their
        ''' native offsets.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=10)> Dim dblUA_Netto() As MwmOnrmXmlDouble    '--- 10 = MWM_NETTOSUMME_SIZEMAX  --- Netto-Summe für UA
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=10)> Dim dblUA_Satz() As MwmOnrmXmlDouble               '--- USt-Satz für UA
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=10)> Dim dblUA_Betrag() As MwmOnrmXmlDouble       '--- USt-Betrag für UA
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=10)> Dim dblUA_Brutto() As MwmOnrmXmlDouble       '--- Brutto für UA
        Dim dblAngebotsPreis As MwmOnrmXmlDouble                          '--- Angebotspreis
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=3 + 1)> Dim szCheck As String             '--- Struktur "korrekt" initialisiert und gefüllt ?=?
    End Structure

    <StructLayout(LayoutKind.Sequential, Pack:=4, CharSet:=CharSet.Unicode)> Public Structure MwmOnrmXmlGrafikInfo
        Dim nLfdNr As Integer                       '--- Anfangssatz (= 0)
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=60 + 1)> Dim szBezeichnung As String             '--- Bezeichnung
        ''' <summary>
        ''' This holds one of the MWMONRMXML_GRAFIK_* values, where 0 means not defined.
        ''' </summary>
        Dim wFormat As Short                              '--- Format der abzugebenden Grafik
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=36 + 1)> Dim szID As String                      '--- Identifikation der Grafik
        Dim nSizeInBytes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=3 + 1)> Dim szCheck As String             '--- Struktur "korrekt" initialisiert und gefüllt ? = ?
    End Structure

    ''' <summary>
    ''' The Init routines prepare a structure on the native side, including szCheck, which its own
    ''' comment describes as the mark of a correctly initialised structure. Call them before filling
    ''' a structure by hand, instead of relying on the all-default value of a new Structure.
    ''' </summary>
    Public Declare Unicode Sub MwmOnrmXmlInitHeader Lib "MwmOnrmXml.dll" (ByRef pHeader As MwmOnrmXmlHeader)

    Public Declare Unicode Sub MwmOnrmXmlInitPosition Lib "MwmOnrmXml.dll" (ByRef pPos As MwmOnrmXmlPosition)

    Public Declare Unicode Sub MwmOnrmXmlInitGesamtsumme Lib "MwmOnrmXml.dll" (ByRef pGesSum As MwmOnrmXmlGesamtsumme)

    Public Declare Unicode Sub MwmOnrmXmlInitLbKenndaten Lib "MwmOnrmXml.dll" (ByRef pGI As MwmOnrmXmlLbKenndaten)

    Public Declare Unicode Sub MwmOnrmXmlInitGrafikInfo Lib "MwmOnrmXml.dll" (ByRef pGI As MwmOnrmXmlGrafikInfo)

    ''' <summary>
    ''' The library writes the handle into hOenorm. Every later Imp call takes that value by value.
    ''' Errors during Init come back through pErrorInfo, because GetError itself needs a handle.
    ''' </summary>
    Public Declare Unicode Function MwmOnrmXmlImpInit Lib "MwmOnrmXml.dll" (ByRef hOenorm As Integer, ByVal pszLicenseId As String, ByRef pErrorInfo As MwmOnrmXmlError) As Boolean

    ''' <summary>
    ''' A Boolean result from a Declare function is marshalled as a 4-byte Windows BOOL, where any
    ''' nonzero value means True.
    ''' </summary>
    Public Declare Unicode Function MwmOnrmXmlImpTestFile Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByVal pszFile As String) As Boolean

    Public Declare Unicode Function MwmOnrmXmlImpOpen Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByVal pszFile As String) As Boolean

    Public Declare Unicode Function MwmOnrmXmlImpHeader Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pHeader As MwmOnrmXmlHeader) As Boolean

    Public Declare Unicode Function MwmOnrmXmlImpGetGesamtSumme Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pGesSum As MwmOnrmXmlGesamtsumme) As Boolean

    Public Declare Unicode Function MwmOnrmXmlImpGetLbKenndaten Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByVal bErgLB As Integer, ByRef pLbKenndaten As MwmOnrmXmlLbKenndaten) As Boolean

    Public Declare Unicode Function MwmOnrmXmlImpPos Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pPos As MwmOnrmXmlPosition) As Boolean

    ''' <summary>
    ''' pszText refers to a buffer of 1000 characters, so nSizeInChars must not exceed 1000. The
    ''' same applies to GetNotiz and GetKommentar. The result is an Integer, not a Boolean, so it is
    ''' not marshalled as a BOOL.
    ''' </summary>
    Public Declare Unicode Function MwmOnrmXmlImpGetText Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByVal wTargetType As Short, ByRef pszText As OENORMTEXT, ByVal nSizeInChars As Integer, ByVal bCont As Integer) As Integer

    Public Declare Unicode Function MwmOnrmXmlImpGetNotiz Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByVal wTargetType As Short, ByRef pszText As OENORMTEXT, ByVal nSizeInChars As Integer, ByVal bCont As Integer) As Integer

    Public Declare Unicode Function MwmOnrmXmlImpGetKommentar Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByVal wTargetType As Short, ByRef pszText As OENORMTEXT, ByVal nSizeInChars As Integer, ByVal bCont As Integer) As Integer

    Public Declare Unicode Function MwmOnrmXmlImpGetGrafikInfo Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pGrafikInfo As MwmOnrmXmlGrafikInfo, ByVal bNext As Integer) As Boolean

    Public Declare Unicode Function MwmOnrmXmlImpGetError Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pErrorInfo As MwmOnrmXmlError) As Boolean

    ''' <summary>
    ''' Ansi has no effect on these subs because they pass no strings, only the Integer handle.
    ''' </summary>
    Public Declare Ansi Sub MwmOnrmXmlImpClose Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer)

    Public Declare Ansi Sub MwmOnrmXmlImpDeinit Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer)

    ''' <summary>
    ''' Export uses its own Init with the same pattern. Its handle is what the Exp calls below take.
    ''' </summary>
    Public Declare Unicode Function MwmOnrmXmlExpInit Lib "MwmOnrmXml.dll" (ByRef hOenorm As Integer, ByVal pszLicenseId As String, ByRef pErrorInfo As MwmOnrmXmlError) As Boolean

    Public Declare Unicode Function MwmOnrmXmlExpOpen Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByVal pszFile As String) As Boolean

    Public Declare Unicode Function MwmOnrmXmlExpHeader Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pHeader As MwmOnrmXmlHeader) As Boolean

    ''' <summary>
    ''' The structure is passed by reference, so the library gets its address.
    ''' ExpHeader and ExpPos pass ByRef as well.
    ''' </summary>
    Public Declare Unicode Function MwmOnrmXmlExpPutGesamtSumme Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pGesSum As MwmOnrmXmlGesamtsumme) As Boolean

    Public Declare Unicode Function MwmOnrmXmlExpPos Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pPos As MwmOnrmXmlPosition) As Boolean

    ''' <summary>
    ''' bMore is a Boolean parameter, so it is marshalled as a 4-byte BOOL as well.
    ''' </summary>
    Public Declare Unicode Function MwmOnrmXmlExpPutText Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByVal wSourceType As Short, ByRef pszText As OENORMTEXT, ByVal bMore As Boolean) As Boolean

    Public Declare Unicode Function MwmOnrmXmlExpPutGrafik Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pGrafikInfo As MwmOnrmXmlGrafikInfo, ByRef pGrafik As Byte) As Boolean

    Public Declare Unicode Function MwmOnrmXmlExpGetError Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer, ByRef pErrorInfo As MwmOnrmXmlError) As Boolean

    Public Declare Ansi Sub MwmOnrmXmlExpClose Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer)

    Public Declare Ansi Sub MwmOnrmXmlExpDeinit Lib "MwmOnrmXml.dll" (ByVal hOenorm As Integer)
End Module
