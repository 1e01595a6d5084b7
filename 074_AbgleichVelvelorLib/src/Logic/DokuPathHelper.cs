
/*
 * Builds backslash-separated document folder paths below a root directory. An address folder comes
 * from its group and number, and an order folder sits beneath that address folder. The public
 * methods put the root and a backslash in front of subpaths built by the private helpers.
 */
namespace AbgleichVelvelor.Lib.Logic
{
    internal class DokuPathHelper
    {
        private readonly string _dokuPath;

        public DokuPathHelper(string dokuPath)
        {
            _dokuPath = dokuPath;
        }

        public string GetAdresseDokuPath(string adressNr, string adressgruppe)
        {
            return _dokuPath + "\\" + GetAdresseDokuPathSubDir(adressNr, adressgruppe);
        }

        public string GetAuftragDokuPath(string projektNr, bool istReparatur, string adressNr, string adressgruppe)
        {
            return _dokuPath + "\\" + GetAuftragDokuPathSubDir(projektNr, istReparatur, adressNr, adressgruppe);
        }

        private string GetAdresseDokuFolderName(string adressgruppe)
        {
            // Any group not listed, including the "" that Adressgruppe.FromAdresseKey returns for
            // an unknown key, falls to "Manuell".
            return adressgruppe switch
            {
                Adressgruppe.Kunde => "Kunden",
                Adressgruppe.Lieferant => "Lieferanten",
                Adressgruppe.Architekt => "Architekten",
                Adressgruppe.Interessent => "Interessenten",
                Adressgruppe.Adresse => "Sonstige",
                Adressgruppe.Mitarbeiter => "Mitarbeiter",
                _ => "Manuell"
            };
        }

        private string GetAdresseDokuPathSubDir(string adressNr, string adressgruppe)
        {
            string folder = GetAdresseDokuFolderName(adressgruppe);

            // The "Manuell" folder is shared and gets no number subfolder; e.g. group "K" with
            // number "1001" gives "Kunden\1001", while an unknown group gives just "Manuell".
            if (folder != "Manuell")
            {
                folder += "\\" + adressNr;
            }

            return folder;
        }

        private string GetAuftragDokuFolderName(bool istReparatur)
        {
            return (istReparatur) ? "Reparatur" : "Projekt";
        }

        private string GetAuftragDokuPathSubDir(string projektNr, bool istReparatur, string adressNr, string adressgruppe)
        {
            // e.g. root "D:\Doku", project "P7", repair true, number "1001", group "K" gives
            // "D:\Doku\Kunden\1001\Reparatur\P7" through GetAuftragDokuPath.
            return GetAdresseDokuPathSubDir(adressNr, adressgruppe) + "\\" + GetAuftragDokuFolderName(istReparatur) + "\\" + projektNr;
        }
    }
}
