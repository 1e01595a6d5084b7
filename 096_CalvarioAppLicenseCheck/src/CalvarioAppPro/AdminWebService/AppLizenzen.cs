/*
 * Holds one license record deserialized from the admin web service: app code, customer GUID,
 * license count and optional expiry date.
 */
using System;

namespace Calvario.AppLicenseCheck.CalvarioAppPro.AdminWebService
{
    internal  class AppLizenzen
    {
        public int Id { get; set; }

        public string AppLizenzenGuid { get; set; }

        public string KundeGuid { get; set; }

        public string AppCode { get; set; }

        public int AnzahlLizenzen { get; set; }

        public DateTime? AblaufDatum { get; set; }
    }
}
