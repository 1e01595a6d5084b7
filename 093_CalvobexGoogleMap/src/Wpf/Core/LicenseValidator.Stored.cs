// Rest of the partial class LicenseValidator and the licence types it uses (not in the repository; written from
// LicenseValidator.cs and GmapProxy.Authenticate): the licence key handed to Map.Initialize is the stored licence;
// a licence that needs online validation is asked of the licence service (LicenseService.cs: a stand-in that refuses).
using System;

namespace Calvobex.GoogleMap.Wpf.Core
{
    internal partial class LicenseValidator
    {
        internal LicenseStatus Status { get { lock (syncRoot) return status; } }

        /// <summary>Takes the licence key of the client info (Map.Initialize's licence key) as the stored licence.</summary>
        private void LoadStoredLicense()
        {
            lock (syncRoot)
            {
                licenseKey = clientInfo.LicenseKey ?? string.Empty;
                cachedLicense = licenseKey.Length == 0 ? null : new LicenseData(licenseKey, LicenseType.Online);
            }
        }

        private static bool RequiresOnlineValidation(LicenseType type) => type == LicenseType.Online;
    }

    internal enum LicenseStatus { Unlicensed, Licensed, Refused }

    internal enum LicenseMode { Default }

    internal enum LicenseType { Online }

    internal sealed class LicenseRequestOptions { }

    internal sealed class LicenseClientInfo
    {
        internal string CustomerId { get; }
        internal string LicenseKey { get; }

        internal LicenseClientInfo(string customerId, string licenseKey)
        {
            CustomerId = customerId;
            LicenseKey = licenseKey;
        }

        internal LicenseClientInfo(LicenseClientInfo other) : this(other.CustomerId, other.LicenseKey) { }
    }

    internal sealed class LicenseData
    {
        internal string Key { get; }
        internal LicenseType LicenseType { get; }

        internal LicenseData(string key, LicenseType licenseType)
        {
            Key = key;
            LicenseType = licenseType;
        }

        internal bool IsValid() => !string.IsNullOrWhiteSpace(Key);
    }

    internal sealed class LicenseRequest
    {
        internal bool IsDesignMode { get; }
        internal string ProductVersion { get; }

        internal LicenseRequest(bool isDesignMode, string productVersion)
        {
            IsDesignMode = isDesignMode;
            ProductVersion = productVersion;
        }
    }

    internal sealed class LicenseResponse
    {
        internal LicenseStatus Status { get; }
        internal bool IsFromCache { get; }

        internal LicenseResponse(LicenseStatus status, bool isFromCache)
        {
            Status = status;
            IsFromCache = isFromCache;
        }
    }

    internal static class LicenseSerializer
    {
        internal static string SerializeClientInfo(LicenseClientInfo info) =>
            new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(new { customer = info.CustomerId });

        internal static string SerializeRequest(LicenseRequest request) =>
            new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(new { designMode = request.IsDesignMode, version = request.ProductVersion });
    }

    internal static class LicenseClock
    {
        internal static DateTime GetNow() => DateTime.UtcNow;
    }

    internal static class LicensePolicy
    {
        /// <summary>The service's answer counts, a cached one too.</summary>
        internal static bool IsStrictValidation() => true;
    }
}
