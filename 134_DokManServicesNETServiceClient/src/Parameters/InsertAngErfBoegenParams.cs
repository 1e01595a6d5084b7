/*
 * Request body for the bulk form upload; InsertAngErfBoegen fills it only after every form matches
 * KundeNr and FirmenNr.
 */
using DokManServicesNET.ServiceClient.DTOs;
using System.Collections.Generic;

namespace DokManServicesNET.ServiceClient.Parameters
{
    internal class InsertAngErfBoegenParams
    {
        public IEnumerable<Angebotserfassungsbogen> Boegen { get; set; }

        public string KundeNr { get; set; }

        public int FirmenNr { get; set; }

        public string Kennung { get; set; }
        public string PWD { get; set; }
        public string Sekret { get; set; }
    }
}
