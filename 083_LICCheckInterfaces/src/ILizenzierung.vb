' VB form of ILizenzierung.cs (same members and order): VB callers use ModulName(n), LizenzText(n), IstTestVersion(n),
' TestVersionAblaufDatum(n) as parameterised properties, which the C# [SpecialName] get_X methods do not provide.
Namespace LIC_Check_Interfaces
    ''' <summary>
    ''' Schnittstellenbeschreibung für Lizenzierung
    ''' Es können Haupt- und Unterlizenzen in einem System sein.
    ''' Alle sind 0-basiert und können im Bereich eines Int32 (32bit) verwaltet werden.
    ''' Es gibt die Möglichkeit den Lizenzstatus über ein Lizenzfile (übergeben) und auch nur Wert als Mehrfachadditionsrechnung zu bekommen.
    ''' Wird nur eine Multiplikationsrechnung (aller aktiven Lizenzen Addieren) übergeben,
    ''' werden alle aktiven Lizenzen (nur Hauptlizenzen) aus der Datenbank gelesen.
    ''' </summary>
    Public Interface ILizenzierung
#Region "Eigenschaften"
        ''' <summary>Ablaufdatum der Ermittlungsphase</summary>
        ReadOnly Property ErmittlungsPhaseAblaufDatum As Date

        ''' <summary>Bezeichnung aller Hauptlizenzen einlesen ()</summary>
        ReadOnly Property HauptLizenzen As String()

        ''' <summary>Bezeichnung aller Unterlizenzen einlesen ()</summary>
        ReadOnly Property UnterLizenzen As String()

        ''' <summary>ModulNr ist gemäß diesen Lizenzen aktiviert?</summary>
        Default ReadOnly Property IstModulAktiviert(pintModulNr As Integer) As Boolean

        ''' <summary>Bezeichnung der ModulNr einlesen</summary>
        ReadOnly Property ModulName(pintModulNr As Integer) As String

        ''' <summary>Lizenztext der ModulNr einlesen</summary>
        ReadOnly Property LizenzText(pintModulNr As Integer) As String

        ''' <summary>Liest alle aktiven Lizenzen</summary>
        ReadOnly Property Lizenzen As String()

        ''' <summary>Gibt es eine TestVersion?</summary>
        ReadOnly Property IstTestVersion(pintModulNr As Integer) As Boolean

        ''' <summary>Liest das Ablaufdatum der TestVersion</summary>
        ReadOnly Property TestVersionAblaufDatum(pintModulNr As Integer) As Date

        ''' <summary>Ist die Ermittlungsphase aktiv?</summary>
        ReadOnly Property IstErmitllungsPhaseAktiv As Boolean

        ''' <summary>RückgabeWert einer COM-Funktion (recht haltbar)</summary>
        ReadOnly Property LastError As String
#End Region

#Region "Methoden"
        ''' <summary>Eintragen von zusätzlichen Pfaden (z.B. das Bin-Verzeichnis)</summary>
        Sub Init(pstrLicCheckDir As String, pstrJETDBDir As String, pstrSQLServer As String, pstrSQLUser As String, pstrSQLPassword As String)

        ''' <summary>Freischalten der Ermittlungsphase - gilt nur für 2 Tage und wird von der LIC_CheckDLL nur 1x am Tag ausgeführt!</summary>
        Sub LizenzenEinlesen()

        ''' <summary>Lizenz-Datei erstellen (am bereits gültigen aktuellen Lizenz-Pfad)</summary>
        Function CreateLicFile(pbolEncrypted As Boolean, Optional pstrLicFileDestDir As String = "") As String

        ''' <summary>Hauptlizenz sperren / entfernen</summary>
        Sub HauptLizenzSperren(pintModulNr As Integer)

        ''' <summary>Hauptlizenz freischalten / erstellen bzw Anzahl ändern</summary>
        Sub HauptLizenzFreischalten(pintModulNr As Integer, pintAnzahlLizenzen As Integer)

        ''' <summary>Unterlizenz freischalten - Unterlizenzen werden produktiv gesetzt</summary>
        Sub UnterLizenzFreischalten(pintModulNr As Integer)

        ''' <summary>Unterlizenz sperren - Unterlizenzen werden entfernt</summary>
        Sub UnterLizenzSperren(pintModulNr As Integer)

        ''' <summary>Modul-Lizenz fordern wenn sonst nichts da ist - Ermiltungsphase wird eingetragen.</summary>
        ''' <returns>0 = erfolgreich / 1 = Ermittlungsphase bereits verwendet</returns>
        Function ModulRegistrieren(pintModulNr As Integer) As Integer
#End Region
    End Interface
End Namespace
