/*
 * Tracks the license state of the map control and settles it asynchronously. ValidateAsync runs
 * LoadStoredLicense, marks a missing or invalid cached license as Unlicensed, and for license
 * types that need it sends a serialized request to the license service and may adopt the returned
 * status. Status and isValidationCompleted are written inside locks on syncRoot, and once a run
 * completes, later calls stop early.
 */
namespace Calvobex.GoogleMap.Wpf.Core
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Threading.Tasks;
    using Calvobex.GoogleMap.FeatureLayers;

    #region Other class(s)

    internal partial class LicenseValidator
    {
        #region Readonly & static field(s)

        /// <summary>
        /// Lock object held by the constructor and by each state update in ValidateAsync.
        /// </summary>
        private readonly object syncRoot = new object();
        private readonly string serviceAddress;
        private readonly LicenseClientInfo clientInfo;
        private readonly string clientInfoData;
        private readonly string productVersion;
        private readonly bool isDesignMode;

        #endregion

        #region Field(s)

        private LicenseRequestOptions requestOptions = null;
        private bool isEnabled;
        private LicenseStatus status;
        private DateTime createdAt;
        private LicenseMode mode;
        private DateTime lastCheckedAt;
        private int failureCount;
        private bool isValidationCompleted;
        private LicenseData cachedLicense;
        private string licenseKey;
        private string licenseOwner;
        private string licenseComment;
        #endregion

        #region Constractor & Destractor

        internal LicenseValidator(string serviceAddress, LicenseClientInfo clientInfo, string productVersion, bool isDesignMode)
        {
            lock (syncRoot)
            {
                this.serviceAddress = serviceAddress;
                this.clientInfo = new LicenseClientInfo(clientInfo);
                // Serialized once here and reused as clientInfoData for every service request.
                clientInfoData = LicenseSerializer.SerializeClientInfo(this.clientInfo);
                this.productVersion = productVersion;
                this.isDesignMode = isDesignMode;
                requestOptions = null;
                isEnabled = true;
                // Stays Unlicensed until ValidateAsync sets another status.
                status = LicenseStatus.Unlicensed;
                createdAt = LicenseClock.GetNow();
                mode = LicenseMode.Default;
                lastCheckedAt = LicenseClock.GetNow();
                failureCount = 0;
                isValidationCompleted = false;
                cachedLicense = null;
                licenseKey = string.Empty;
                licenseOwner = string.Empty;
                licenseComment = string.Empty;
            }
        }

        #endregion

        #region Method(s)

        internal async Task ValidateAsync()
        {
            LoadStoredLicense();

            // LoadStoredLicense has already run at this point, but a completed validation is
            // final, so the service is not contacted again.
            if (isValidationCompleted)
            {
                return;
            }

            // A null license, or one failing IsValid, ends validation as Unlicensed without any
            // network call.
            if (cachedLicense == null || !cachedLicense.IsValid())
            {
                lock (syncRoot)
                {
                    status = LicenseStatus.Unlicensed;
                    isValidationCompleted = true;
                }
                return;
            }

            // License types that skip online checking keep the current status unchanged.
            if (RequiresOnlineValidation(cachedLicense.LicenseType))
            {
                LicenseRequest request = new LicenseRequest(isDesignMode, productVersion);
                string requestData = LicenseSerializer.SerializeRequest(request);
                LicenseResponse response = await LicenseService.ValidateAsync(serviceAddress, licenseKey, requestData, clientInfoData, request, requestOptions);

                // Under strict validation every response status is adopted; otherwise a cached
                // response is ignored and the earlier status stays.
                lock (syncRoot)
                {
                    if (LicensePolicy.IsStrictValidation())
                    {
                        status = response.Status;
                    }
                    else if (!response.IsFromCache)
                    {
                        status = response.Status;
                    }
                }
            }

            // If the awaited service call throws, this line is skipped, leaving validation
            // incomplete so a later call tries again.
            lock (syncRoot)
            {
                isValidationCompleted = true;
            }
        }

        #endregion
    }
    #endregion
}
