/*
 * Result of one license check, returned through the checker's asynchronous check method.
 */
namespace Calvario.AppLicenseCheck.Contract
{
    public class AppLicenseCheckResult
    {
        public bool Success { get; set; }

        public bool Licensed { get; set; }

        public string Message { get; set; }
    }
}
