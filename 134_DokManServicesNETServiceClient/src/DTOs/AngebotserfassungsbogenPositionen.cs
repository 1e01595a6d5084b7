/*
 * Position row passed to InsertAngErfBogenPositionen, which sends the rows in groups by Nummer;
 * KundeNr and FirmenNr must match the call's arguments.
 */
namespace DokManServicesNET.ServiceClient.DTOs
{
    public class AngebotserfassungsbogenPositionen
    {
        public int Id { get; set; }

        public int Nummer { get; set; }

        public int Zeile { get; set; }

        public string Bezeichnung { get; set; }

        public string LeistNr { get; set; }

        public string Mengeneinheit { get; set; }

        public string KundeNr { get; set; }

        public int FirmenNr { get; set; }
    }
}
