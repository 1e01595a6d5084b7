/*
 * Hands out one shared service client per base address, created lazily and kept in a static
 * dictionary for the life of the process. A null or empty address falls back to the production
 * address.
 */
using DMSLib.Globals;
using DMSLib.LocalAdmin;
using DokManServicesNET.ServiceClient;
using System;
using System.Collections.Generic;

namespace Dokumentenmanagement.Utils
{
    public static class DokManWebServiceLocator
    {
        /// <summary>
        /// Keys compare case-insensitively, so addresses that differ only in letter case share one
        /// client.
        /// </summary>
        private static Dictionary<string, DokManServicesNETServiceClient> _ServiceDict = new Dictionary<string, DokManServicesNETServiceClient>(StringComparer.OrdinalIgnoreCase);

        public const string ProductionBaseAddress = "https://dms.example:443";
        public const string TestBaseAddress = "http://dms-test.example:80";

        public static DokManServicesNETServiceClient GetWebService(string baseAddress)
        {
            if(string.IsNullOrEmpty(baseAddress))
            {
                baseAddress = ProductionBaseAddress;
            }

            DokManServicesNETServiceClient ret;
            if(_ServiceDict.TryGetValue(baseAddress, out ret) == false)
            {
                ret = new DokManServicesNETServiceClient(baseAddress);
                _ServiceDict[baseAddress] = ret;
            }
            return ret;
        }
    }
}
