using System;
using System.Runtime.CompilerServices;

namespace LIC_Check_Interfaces
{
    /// <summary>
    /// Schnittstellenbeschreibung für Lizenzierung
    /// Es können Haupt- und Unterlizenzen in einem System sein.
    /// Alle sind 0-basiert und können im Bereich eines Int32 (32bit) verwaltet werden.
    /// Es gibt die Möglichkeit den Lizenzstatus über ein Lizenzfile (übergeben) und auch nur Wert als Mehrfachadditionsrechnung zu bekommen.
    /// Wird nur eine Multiplikationsrechnung (aller aktiven Lizenzen Addieren) übergeben,
    /// werden alle aktiven Lizenzen (nur Hauptlizenzen) aus der Datenbank gelesen.
    /// </summary>
    public interface ILizenzierung
    {
        #region Eigenschaften
        /// <summary>
        /// Ablaufdatum der Ermittlungsphase
        /// </summary>
        /// <returns>Ablaufdatum der Ermittlungsphase</returns>
        DateTime ErmittlungsPhaseAblaufDatum { get; }

        #region Haupt-/Unterlizenzen
        /// <summary>
        /// Bezeichnung aller Hauptlizenzen einlesen ()
        /// </summary>
        /// <returns>Array mit allen aktiven Hauptlizenzen bzw leeres Array</returns>
        string[] HauptLizenzen { get; }

        /// <summary>
        /// Bezeichnung aller Unterlizenzen einlesen ()
        /// </summary>
        /// <returns>Array mit allen aktiven Unterlizenzen bzw leeres Array</returns>
        string[] UnterLizenzen { get; }

        /// <summary>
        /// ModulNr ist gemäß diesen Lizenzen aktiviert?
        /// </summary>
        /// <param name="pintModulNr">Modulnummer</param>
        /// <returns>True wenn ModulNr aktiviert, False andernfalls</returns>
        [IndexerName("IstModulAktiviert")]
        bool this[int pintModulNr] { get; }

        /// <summary>
        /// Bezeichnung der ModulNr einlesen
        /// </summary>
        /// <param name="pintModulNr">Modulnummer</param>
        /// <returns>Bezeichnung des Moduls (z.B. Basismodul) bzw Leerstring</returns>
        [SpecialName]
        string get_ModulName(int pintModulNr);

        /// <summary>
        /// Lizenztext der ModulNr einlesen
        /// </summary>
        /// <param name="pintModulNr">Modulnummer</param>
        [SpecialName]
        string get_LizenzText(int pintModulNr);
        #endregion

        /// <summary>
        /// Liest alle aktiven Lizenzen
        /// </summary>
        /// <returns>Array mit aktiven Lizenzen</returns>
        string[] Lizenzen { get; }

        /// <summary>
        /// Gibt es eine TestVersion?
        /// </summary>
        /// <returns>True wenn ein Modul eine Testversion hat</returns>
        [SpecialName]
        bool get_IstTestVersion(int pintModulNr);

        /// <summary>
        /// Liest das Ablaufdatum der TestVersion
        /// </summary>
        /// <returns>Ablaufdatum der TestVersion (für das Modul)</returns>
        [SpecialName]
        DateTime get_TestVersionAblaufDatum(int pintModulNr);

        /// <summary>
        /// Ist die Ermittlungsphase aktiv?
        /// </summary>
        /// <returns>True wenn die Ermittlungsphase aktiv ist</returns>
        bool IstErmitllungsPhaseAktiv { get; }

        /// <summary>
        /// RückgabeWert einer COM-Funktion (recht haltbar)
        /// </summary>
        string LastError { get; }
        #endregion

        #region Methoden
        /// <summary>
        /// Eintragen von zusätzlichen Pfaden (z.B. das Bin-Verzeichnis - wenn das Verzeichnis, wo die Keys sind bekannt ist, ist das nicht notwendig)
        /// Wird nur das LicChecker.dll zusätzlich referenziert (und bei VS als Nutzung von COM zu konfigurieren), so wird die Methode nicht benötigt.
        /// </summary>
        /// <param name="pstrLicCheckDir">Verzeichnis der LicCheck.dll</param>
        /// <param name="pstrJETDBDir">Verzeichnis der Jet-Datenbank</param>
        /// <param name="pstrSQLServer">SQL-Server</param>
        /// <param name="pstrSQLUser">SQL-User</param>
        /// <param name="pstrSQLPassword">SQL-Password</param>
        void Init(string pstrLicCheckDir, string pstrJETDBDir,
            string pstrSQLServer, string pstrSQLUser,
            string pstrSQLPassword);

        /// <summary>
        /// Freischalten der Ermittlungsphase - gilt nur für 2 Tage und wird von der LIC_CheckDLL nur 1x am Tag ausgeführt!
        /// </summary>
        void LizenzenEinlesen();

        /// <summary>
        ///  Lizenz-Datei erstellen (am bereits gültigen aktuellen Lizenz-Pfad)
        /// </summary>
        /// <param name="pstrLicFileDestDir">Zielpfad der Datei (muss Schreibberechtigung haben), wenn nichts angegeben wird, so wird am Lic-Pfad die erstellt</param>
        string CreateLicFile(bool pbolEncrypted, string pstrLicFileDestDir = "");

        /// <summary>
        ///  Hauptlizenz sperren / entfernen
        /// </summary>
        void HauptLizenzSperren(int pintModulNr);

        /// <summary>
        ///  Hauptlizenz freischalten / erstellen bzw Anzahl ändern
        /// </summary>
        /// <param name="pintModulNr">Nummer des Moduls (hier gibt es die Hauptlizenz)</param>
        /// <param name="pintAnzahlLizenzen">Anzahl der Lizenzen der Hauptlizenz</param>
        void HauptLizenzFreischalten(int pintModulNr, int pintAnzahlLizenzen);

        /// <summary>
        ///  Unterlizenz freischalten - Unterlizenzen werden produktiv gesetzt
        /// </summary>
        /// <param name="pintModulNr">Modulnummer</param>
        void UnterLizenzFreischalten(int pintModulNr);

        /// <summary>
        ///  Unterlizenz sperren - Unterlizenzen werden entfernt
        /// </summary>
        /// <param name="pintModulNr">Modulnummer</param>
        void UnterLizenzSperren(int pintModulNr);

        /// <summary>
        ///  Modul-Lizenz fordern wenn sonst nichts da ist - Ermiltungsphase wird eingetragen.
        /// </summary>
        /// <returns>0 = erfolgreich / 1 = Ermittlungsphase bereits verwendet</returns>
        int ModulRegistrieren(int pintModulNr);
        #endregion
    }
}
