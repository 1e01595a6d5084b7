/*
 * Form record passed to InsertAngErfBoegen, whose KundeNr and FirmenNr must equal that call's
 * arguments.
 */
namespace DokManServicesNET.ServiceClient.DTOs
{
    public class Angebotserfassungsbogen
    {
        public int Id { get; set; }

        public string Bezeichnung { get; set; }

        public int Nummer { get; set; }

        public string KundeNr { get; set; }

        public int FirmenNr { get; set; }
    }
}
