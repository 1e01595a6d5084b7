/*
 * Declares a contract, with no implementation, for a component that is configured through Init and
 * then exchanges string, int, bool and DateTime values through its methods. Its three properties
 * are read-only.
 */
using System;
using System.Runtime.InteropServices;
namespace LIC_Transmit_Interfaces
{
	public interface ITransmitter
	{
		/// <summary>
		/// Takes all configuration in one call: two directory paths, a SQL server name, user and
		/// password, an int, and a bool debug flag.
		/// </summary>
		void Init(string pstrLicTransmitDir, string pstrJETDBDir, string pstrSQLServer, string pstrSQLUser, string pstrSQLPassword, int pintFirmenNr, bool pbolDebug);

		string GetVelvelorKundeNrDecrypted(string pstrKundeNrEncrypted);

		string GetVelvelorKundeNrEncrypted(string pstrKundeNrDecrypted);

		string GetTabelleVelvelorFirmenAdresse();

		string GetTabelleVelvelorTransmit();

		string GetTabelleVelvelorAdressDaten();

		bool WriteVelvelorFirmenAdresse(string pstrVelvelorAdressDaten);

		bool WriteVelvelorAdressDaten(string pstrVelvelorAdressDaten);

		bool WriteVelvelorTransmitDaten(string pstrVelvelorAdressDaten);

		bool WriteVelvelorVersionsliste();

		bool WriteVelvelorTransmitKundeGuidToWebserver(string pstrKundeNr, int pstrKundeLfdNr, string pstrKundeGUID);

		bool WriteVelvelorName1ToWebServer(string pstrName1, string pstrKundeGUID);

		bool WriteVelvelorFirmenAdresseToWebServer(string pstrVelvelorAdressDaten);

		bool WriteVelvelorFirmenAdresseNachAenderungToWebServer(string pstrVelvelorAdresse, string pstrKundeGUID);

		/// <summary>
		/// Optional with DefaultParameterValue("") lets callers omit pstrLizenzen, and the empty
		/// string is then passed in its place.
		/// </summary>
		bool WriteLicencesToWebServer(string pstrKundeGUID, [Optional, DefaultParameterValue("")] string pstrLizenzen);

		bool WriteHatInteresseArchivDMSToWebserver(string pstrKundeGUID, bool pbolHatInteresse);

		bool WriteAblaufDatumKundeToWebServer(string pstrKundeGUID, DateTime pdtAblaufDatumKunde);

		bool WriteWebServerKundeNrInVelvelorTransmit(string pstrKundeNr, int pintKundeLfdNr, string pstrKundeGUID);

		bool WriteProgrammeToWebServer(string pstrKundeGUID);

		bool GetLicencesFromWebServer(string pstrKundeGUID);

		bool GetSetupBerechtigung(string pstrFirmenAdresse);

		string GetWebServerKundeNr(string pstrVelvelorAdressDaten);

		string GetWebServerNaechsteFreieKundeNr();

		int GetWebServerNaechsteFreieLfdNr(string pstrKundeNr);

		string GetWebServerKundeGUID(string pstrVelvelorAdressDaten);

		int GetWebServerKundeID(string pstrVelvelorAdressDaten);

		int GetWebServerKundeLfdNr(string pstrVelvelorAdressDaten);

		string GetTabelleKundenWebServer(string pstrVelvelorAdressDaten);

		string GetTabelleProgrammeWebServer(string pstrKundeGUID);

		DateTime GetWebServerAblaufDatum(string pstrKundeGUID);

		/// <summary>
		/// Both parameterless and void, so anything it produces must be observed through other
		/// members.
		/// </summary>
		void LizenzenEinlesen();

		string ReadLicenceFromVelvelorDB();

		/// <summary>
		/// Get-only here, so callers through this interface can read but never assign these values.
		/// </summary>
		string ConnectionStringWebServer
		{
			get;
		}

		string LastError
		{
			get;
		}

		bool IsInternetAvailable
		{
			get;
		}
	}
}
