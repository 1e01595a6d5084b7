using System;

namespace Dravitia.AVA.Converter
{
    internal static class Converter
    {
        /// <summary>
        /// The program name shown as author and in page footers: the host of the branding URL without
        /// scheme, "www." and top-level domain ("www.branding.example" → "branding").
        /// </summary>
        public static string GetBrandingProgName(string brandingUrl)
        {
            if (string.IsNullOrWhiteSpace(brandingUrl))
            {
                return string.Empty;
            }

            var host = brandingUrl.Trim();
            var scheme = host.IndexOf("://", StringComparison.Ordinal);
            host = (scheme >= 0 ? host.Substring(scheme + 3) : host).Split('/')[0];
            if (host.StartsWith("www.", StringComparison.OrdinalIgnoreCase))
            {
                host = host.Substring(4);
            }

            var lastDot = host.LastIndexOf('.');
            return lastDot > 0 ? host.Substring(0, lastDot) : host;
        }
    }
}
