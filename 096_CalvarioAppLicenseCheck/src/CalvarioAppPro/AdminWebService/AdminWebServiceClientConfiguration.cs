namespace Calvario.AppLicenseCheck.CalvarioAppPro.AdminWebService
{
    /// <summary>
    /// Konfiguration für den AdminWebServiceClient.
    /// </summary>
    internal  class AdminWebServiceClientConfiguration
    {
        /// <summary>
        /// Die API-Endpunkt-Url.
        /// </summary>
        public string Endpoint { get; set; }
    }
}
