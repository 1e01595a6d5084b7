using System;
using System.Net;
using System.Text;
using System.Net.Http;
using System.Threading.Tasks;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.SupportClasses;

#region Additional Namespaces
#endregion


namespace Calvobex.GoogleMap.DataSource.Support
{
    /// <summary>
    /// Static class that performs the HTTP HTTPS calls to the web services to retrieve and process data.
    /// This is an internal class that should not be seen by the consumer of this dll/library.
    /// </summary>
    internal static class DataSource_Access
    {
        /// <summary>
        /// One serializer is shared by every call and turns the three request strings into a JSON
        /// array body.
        /// </summary>
        private static readonly System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();


        /// <summary>
        /// Uses web proxy server supplied to the programmer.  Sends the data via POST to the web service and
        /// awaits for a string response which will then be passed back to the caller
        /// </summary>
        /// <param name="url"></param>
        /// <param name="data"></param>
        /// <param name="proxy"></param>
        /// <returns></returns>
        async static private Task<string> sendTheData(string url, StringContent data, WebProxyServer proxy)
        {
            string Result;
            // The proxy address is always built as plain http from the IP address and port,
            // whatever scheme the target url uses. Default credentials are turned off, so the
            // proxy gets only the credentials set below.
            WebProxy DataProxy = new WebProxy { Address = new Uri(@"http://" + proxy.ipAddress + @":" + proxy.portNumber.ToString()), BypassProxyOnLocal = false, UseDefaultCredentials = false };
            if (proxy.useCredentials())
            {
                DataProxy.Credentials = new NetworkCredential(proxy.username, proxy.password);
            }
            HttpClientHandler myHandler = new HttpClientHandler { Proxy = DataProxy };
            // Passing true makes the client dispose the handler, and with it the proxy, when the
            // using block ends.
            using (HttpClient TheClient = new HttpClient(myHandler, true))
            {
                // The page name is appended directly, so url must already end with a path
                // separator. The body is read whatever the HTTP status code is.
                using (HttpResponseMessage response = await TheClient.PostAsync(url + "TheWebAPIServer.aspx", data))
                {
                    Result = await response.Content.ReadAsStringAsync();
                }
            }

            return Result;
        }


        /// <summary>
        /// Sends the data via POST to the web service and awaits for a string response which
        /// will then be passed back to the caller
        /// </summary>
        /// <param name="url"></param>
        /// <param name="data"></param>
        /// <returns></returns>
        async static private Task<string> sendTheData(string url, StringContent data)
        {
            string Result;
            using (HttpClient TheClient = new HttpClient())
            {
                // The page name is appended directly, so url must already end with a path
                // separator. With no handler given, HttpClient uses the system default proxy
                // settings.
                using (HttpResponseMessage response = await TheClient.PostAsync(url + "TheWebAPIServer.aspx", data))
                {
                    Result = await response.Content.ReadAsStringAsync();
                }
            }

            return Result;
        }

        /// <summary>
        /// Main routine that calls the web service and returns the resulting status
        /// </summary>
        /// <param name="url"></param>
        /// <param name="method"></param>
        /// <param name="with_who"></param>
        /// <param name="with_what"></param>
        /// <param name="requestType"></param>
        /// <param name="proxy"></param>
        /// <returns></returns>
        async static internal Task<DataSourceReturnStatus> SendTheInformation(string url, string method, string with_who, string with_what, DataSourceRequestType requestType, WebProxyServer proxy = null)
        {
            // This is the result when method is null or empty: nothing is sent and the caller gets
            // failure with unknown reasons.
            DataSourceReturnStatus AReturnStatus = new DataSourceReturnStatus(false, ReturnStatusEnum.errorWithUnknownReasons);

            if(!string.IsNullOrEmpty(method))
            {
                // Both request values are required. If either is missing, the call returns before
                // any network traffic.
                if (string.IsNullOrEmpty(with_who) || string.IsNullOrEmpty(with_what))
                {
                    AReturnStatus.returnStatusEnum = ReturnStatusEnum.errorWithIternetConnection;
                    return AReturnStatus;
                }

                // Here success acts as a "try again" flag. Only an HttpRequestException sets it to
                // true, so at most three posts are made and every other outcome leaves after the
                // first attempt.
                for (int attempt = 0; attempt < 3; attempt++)
                {
                    // The flag and status are reset on each pass so an earlier attempt cannot leak
                    // into this one.
                    AReturnStatus.success = false;
                    AReturnStatus.returnStatusEnum = ReturnStatusEnum.errorWithUnknownReasons;

                    try
                    {
                        string[] reg = new string[] { method, with_who, with_what };
                        StringContent AStringContent = new StringContent(serializer.Serialize(reg), System.Text.Encoding.UTF8, "application/json");

                        string PostResult;
                        // A proxy is used only when one is given and it reports itself valid.
                        // Otherwise the direct overload is called.
                        if (!(proxy == null) && proxy.isValid())
                        {
                            PostResult = await sendTheData(url, AStringContent, proxy);
                        }
                        else
                        {
                            PostResult = await sendTheData(url, AStringContent);
                        }
                        var AReturnStatus_Return = DataSource_Encode_and_Decode.decode_the_return_information(PostResult);
                        // The decoded status is taken only if the reply names the same request
                        // type as the one asked for, and ends the attempts. A null reply or a
                        // mismatch leaves the status as unknown reasons.
                        if (!(AReturnStatus_Return == null) && (AReturnStatus_Return.requestType == requestType.requestType))
                        {
                            AReturnStatus.returnStatusEnum = AReturnStatus_Return.returnStatusEnum;
                            AReturnStatus.success = AReturnStatus_Return.success;
                            return AReturnStatus;
                        }
                    }
                    catch (Exception ex)
                    {
                        if (ex is HttpRequestException)
                        {
                            // A connection failure marks the attempt for retry. If all three
                            // attempts fail this way, success is returned as false with the
                            // internet connection status.
                            AReturnStatus.success = attempt < 2;
                            AReturnStatus.returnStatusEnum = ReturnStatusEnum.errorWithIternetConnection;
                        }
                        else
                        {
                            AReturnStatus.success = false;
                            AReturnStatus.returnStatusEnum = ReturnStatusEnum.errorWithUnknownReasons;
                        }
                    }

                    if (AReturnStatus.success == false)
                    {
                        break;
                    }
                    // The thread is blocked for 16 * 17 = 272 ms before the next attempt.
                    System.Threading.Thread.Sleep(16 * 17);
                }
            }

            return AReturnStatus;
        }
    }
}
