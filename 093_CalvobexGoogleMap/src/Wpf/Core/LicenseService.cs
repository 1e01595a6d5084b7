// Stand-in for the map control's licence web service (it can't be had): it always refuses. The service address is
// a setting (environment variable CALVOBEX_LICENSE_SERVICE, default this machine); no request is sent.
using System;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Wpf.Core
{
    internal static class LicenseService
    {
        internal static string ServiceAddress => Environment.GetEnvironmentVariable("CALVOBEX_LICENSE_SERVICE") ?? "http://127.0.0.1:5090/licence";

        internal static Task<LicenseResponse> ValidateAsync(string serviceAddress, string licenseKey, string requestData, string clientInfoData,
            LicenseRequest request, LicenseRequestOptions options) =>
            Task.FromResult(new LicenseResponse(LicenseStatus.Refused, false));
    }
}
