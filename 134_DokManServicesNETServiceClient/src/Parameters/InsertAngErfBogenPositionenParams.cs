/*
 * Request body for one form's positions. NummerBogen holds the Nummer shared by all rows in
 * Positionen, and one instance is sent per group.
 */
using DokManServicesNET.ServiceClient.DTOs;
using System.Collections.Generic;

namespace DokManServicesNET.ServiceClient.Parameters
{
    internal class InsertAngErfBogenPositionenParams
    {
        public IEnumerable<AngebotserfassungsbogenPositionen> Positionen { get; set; }

        public string KundeNr { get; set; }

        public int FirmenNr { get; set; }

        public int NummerBogen { get; set; }

        public string Kennung { get; set; }
        public string PWD { get; set; }
        public string Sekret { get; set; }
    }
}
