/*
 * Uploads a cart file to the shop as a multipart form and returns the redirect target the shop
 * answers with. The form carries the username and password given at construction, the action value
 * from IDSAction.WKE, the version and hook URL from AppSettings, and the file bytes as an XML
 * part, posted to the store URL. The URL is read from the Location header of the 3xx response
 * itself, which is only seen when the supplied HttpClient does not follow redirects, as Program
 * configures it. Disposing the client disposes that HttpClient.
 */
using System.Net.Http.Headers;
using Calvario.IDSWrapper.Models;
using Microsoft.Extensions.Logging;

namespace Calvario.IDSWrapper.Clients;

public sealed class IDSClient : IDisposable
{
    private readonly string username;
    private readonly string password;
    private readonly string storeurl;
    private readonly HttpClient client;
    private readonly AppSettings appSettings;
    private readonly ILogger<IDSClient> logger;
    /// <summary>
    /// Guards Dispose so the HttpClient is disposed at most once.
    /// </summary>
    private bool disposed = false;

    public IDSClient(ILogger<IDSClient> logger, AppSettings appSettings, HttpClient client, string username, string password, string storeurl)
    {
        this.logger = logger;
        this.appSettings = appSettings;
        this.username = username;
        this.password = password;
        this.storeurl = storeurl;
        this.client = client;
        this.logger.LogInformation("IDSClient created for user {Username}", username);
    }

    public async Task<string?> SendCartToShopAsync(string filePath)
    {
        logger.LogInformation("Preparing to send cart to shop. File: {FilePath}", filePath);

        // Checked before the try block, so a missing file is logged once here and not again by the
        // catch below.
        if (!File.Exists(filePath))
        {
            logger.LogError("File not found: {FilePath}", filePath);
            throw new FileNotFoundException("Cart file not found.", filePath);
        }

        try
        {
            byte[] fileBytes = await File.ReadAllBytesAsync(filePath).ConfigureAwait(true);

            using var fileContent = new ByteArrayContent(fileBytes);
            fileContent.Headers.ContentType = MediaTypeHeaderValue.Parse("text/xml");

            using var nameContent = new StringContent(username);
            using var passwordContent = new StringContent(password);
            using var actionContent = new StringContent(IDSAction.WKE.ToString());
            using var versionContent = new StringContent(appSettings.IDSVersion);
            // An absent hook URL is sent as an empty field rather than left out.
            using var hookurlContent = new StringContent(appSettings.IDSHookURL is null ? "" : appSettings.IDSHookURL.ToString());

            // The cart part also carries the bare file name; for example, a path of
            // C:\carts\order.xml sends the filename order.xml.
            using var form = new MultipartFormDataContent
            {
                { nameContent, IDSFormField.Name.ToString() },
                { passwordContent, IDSFormField.Password.ToString() },
                { actionContent, IDSFormField.Action.ToString() },
                { versionContent, IDSFormField.Version.ToString() },
                { hookurlContent, IDSFormField.HookURL.ToString() },
                { fileContent, IDSFormField.Cart.ToString(), Path.GetFileName(filePath) }
            };

            logger.LogDebug("Sending HTTP POST to {Url}", storeurl);

            var response = await client.PostAsync(storeurl, form)
                .ConfigureAwait(false);

            logger.LogInformation("Received response: {StatusCode}", response.StatusCode);

            // HttpStatusCode.Redirect and Found are both 302, and RedirectMethod is 303; 301, 307
            // and every other code fall through to the warning and a null result.
            if (response.StatusCode == System.Net.HttpStatusCode.Redirect
                || response.StatusCode == System.Net.HttpStatusCode.RedirectMethod
                || response.StatusCode == System.Net.HttpStatusCode.Found)
            {
                // Null when the response has no Location header, so the caller gets null in that
                // case too.
                var redirectUrl = response.Headers.Location?.ToString();
                logger.LogInformation("Redirected to: {Location}", redirectUrl);
                return redirectUrl;
            }

            logger.LogWarning("Unexpected response status: {StatusCode}", response.StatusCode);
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Error occurred while sending cart to shop.");
            // Logged and rethrown, so exceptions from reading the file or from PostAsync still
            // reach the caller.
            throw;
        }

        return null;
    }

    public void Dispose()
    {
        if (!disposed)
        {
            client.Dispose();
            disposed = true;
        }
    }
}
