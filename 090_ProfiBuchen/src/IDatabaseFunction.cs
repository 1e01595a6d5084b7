/*
 * Declares the database access contract: connection settings, a connection check, Lieferanten
 * lookups by several contact and tax fields, and reads of Konten, users, Lieferant addresses,
 * payment terms and project search terms.
 */
using System;
using System.Collections.Generic;

namespace ProfiBuchen
{
    internal interface IDatabaseFunction
    {
        string DataSource { get; }
        int DbNo { get; }
        string Password { get; }
        string UserID { get; }

        /// <summary>
        /// Reports the result as a bool, with any failure detail handed back through the out
        /// parameter.
        /// </summary>
        bool CheckDbConnections(out System.Exception exception);
        List<string> FindLieferantenByIban(string Iban);
        List<string> FindLieferantenByKundenNr(string KundenNr);
        List<string> FindLieferantenByMail(string Mail);
        List<string> FindLieferantenByName(string Name);
        List<string> FindLieferantenByPhone(string Phone);
        List<string> FindLieferantenByStreet(string Street);
        List<string> FindLieferantenByUStId(string UStId);
        List<string> FindLieferantenByWeb(string Website);
        /// <summary>
        /// The flag selects whether Skontokonten are requested.
        /// </summary>
        List<DataModel_DatevKonten> GetAllKonten(bool Skontokonten);
        Dictionary<int, string> GetAllUser();
        string GetLieferantAdresse(string LieferNr);
        /// <summary>
        /// Returns four payment-term values through out parameters rather than as one result
        /// object.
        /// </summary>
        void GetLieferantZBed(string LieferNr, out double ZBedSkonto, out int ZBedSkontoTage, out int ZBedTage, out string ZBedText);
        string GetProjektSuchbegriff(string PrjNr);
    }
}
