/*
 * Hosts a WebView2 browser that runs the injected command, opens the URL it returns, and captures
 * a cart posted to the hook URL. The hook filter and handler are attached after WebView2 is ready
 * and before the command runs and navigation starts. A hooked request with a body is parsed as
 * multipart, its cart field is written to the output path from the command line, and the process
 * exits. Setup failures and a missing redirect URL exit with code 1.
 */
using System.Text;
using Calvario.IDSWrapper.Actions;
using Calvario.IDSWrapper.Models;
using HttpMultipartParser;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.Logging;
using Microsoft.Web.WebView2.Core;

namespace Calvario.IDSWrapper;

public partial class MainForm : Form
{
    private readonly IIDSActionCommand action;
    private readonly ILogger<MainForm> logger;
    private readonly AppSettings appSettings;
    private readonly CommandLineArguments commandLineArguments;

    public MainForm(AppSettings appSettings, IIDSActionCommand action, ILogger<MainForm> logger, CommandLineArguments commandLineArguments)
    {
        this.appSettings = appSettings;
        this.action = action;
        this.logger = logger;
        this.commandLineArguments = commandLineArguments;
        InitializeComponent();
        // Started without await so the constructor can return; it resumes on the UI thread once
        // WebView2 is ready, and a failure is logged and ends the process with code 1.
        InitializeAsync().ContinueWith(t =>
        {
            logger.LogError("Initialization failed: {Ex}", t.Exception?.GetBaseException().Message);
            Environment.Exit(1);
        }, CancellationToken.None, TaskContinuationOptions.OnlyOnFaulted, TaskScheduler.Default);
    }

    private async Task InitializeAsync()
    {
        // CoreWebView2 stays null until this completes, so the filter registration below depends
        // on it.
        await webViewWindow.EnsureCoreWebView2Async().ConfigureAwait(true);
        AddWebResourceRequestedFilter();
        var redirectURL = await action.ExecuteAsync().ConfigureAwait(true);
        if (!string.IsNullOrWhiteSpace(redirectURL))
        {
            webViewWindow.Source = new Uri(redirectURL);
        }
        else
        {
            logger.LogError("Failed to get redirect URL from action command.");
            Environment.Exit(1);
        }
    }

    private void AddWebResourceRequestedFilter()
    {
        // Only requests that match the hook URL as a filter pattern, in any resource context,
        // raise WebResourceRequested.
        webViewWindow.CoreWebView2.AddWebResourceRequestedFilter(appSettings.IDSHookURL.ToString(), CoreWebView2WebResourceContext.All);
        webViewWindow.CoreWebView2.WebResourceRequested += WebResourceRequestedHandler;
    }

    /// <summary>
    /// Declared async void because the event needs a void handler. Exceptions rethrown here are
    /// raised on the UI thread's synchronization context rather than returned to any caller.
    /// </summary>
    private async void WebResourceRequestedHandler(object sender, CoreWebView2WebResourceRequestedEventArgs e)
    {
        // The deferral holds the request until the finally block completes it, so WebView2 waits
        // across the awaits below instead of continuing once the handler first yields.
        var deferral = e.GetDeferral();
        try
        {
            var uri = e.Request.Uri;
            var method = e.Request.Method;
            // This is an ordinal prefix test: the request URI must begin with the configured hook
            // URL exactly, including case.
            if (uri.StartsWith(appSettings.IDSHookURL.ToString(), StringComparison.Ordinal))
            {
                await webViewWindow.CoreWebView2.CallDevToolsProtocolMethodAsync("Network.enable", "{}").ConfigureAwait(true);
                logger.LogInformation("Intercepted {Method} request to: {Uri}", method, uri);
                // Hook requests without a body pass through unchanged once the deferral completes.
                if (e.Request.Content is not null)
                {
                    using var contentStream = new MemoryStream();
                    await e.Request.Content.CopyToAsync(contentStream).ConfigureAwait(true);
                    contentStream.Position = 0;
                    var contentType = e.Request.Headers.GetHeader("Content-Type");
                    await HandleMultipartRequest(contentStream, contentType).ConfigureAwait(true);
                    // Reached whenever HandleMultipartRequest returns normally, whether or not a
                    // cart was saved.
                    Environment.Exit(1);
                }
            }
        }
        catch (IOException ex)
        {
            logger.LogError("I/O error in WebResourceRequestedHandler: {Ex}", ex.Message);
        }
        catch (UnauthorizedAccessException ex)
        {
            logger.LogError("Access denied in WebResourceRequestedHandler: {Ex}", ex.Message);
        }
        catch (Exception ex)
        {
            logger.LogError("Unexpected error in WebResourceRequestedHandler: {Ex}", ex.Message);
            throw;
        }
        finally
        {
            deferral.Complete();
        }
    }

    private async Task HandleMultipartRequest(MemoryStream contentStream, string contentType)
    {
        if (contentType.Contains("boundary=", StringComparison.Ordinal))
        {
            // For example, multipart/form-data; boundary="abc" splits into two pieces, and the
            // second piece with its quotes trimmed gives abc.
            var boundary = contentType.Split("boundary=")[1].Trim('"');

            try
            {
                var parser = await MultipartFormDataParser.ParseAsync(contentStream, boundary, Encoding.UTF8).ConfigureAwait(true);
                // Takes the first text part named warenkorb. A missing or empty part means nothing
                // is written.
                var xml = parser.Parameters.FirstOrDefault(p => p.Name == IDSFormField.Cart.ToString())?.Data;

                if (!string.IsNullOrEmpty(xml))
                {
                    logger.LogDebug("Extracted XML: {XML}", xml);
                    await SaveXmlToFile(xml).ConfigureAwait(true);
                }
            }
            catch (MultipartParseException ex)
            {
                logger.LogError("Parser Exception: {Ex}", ex.Message);
                logger.LogDebug("Stack Trace: {Ex}", ex.StackTrace);
                Environment.Exit(1);
            }
        }
    }

    private async Task SaveXmlToFile(string xmlContent)
    {
        try
        {
            // Output must be an absolute path or URI. For example, C:\out\cart.xml becomes a file
            // URI with LocalPath C:\out\cart.xml, while a relative cart.xml makes the constructor
            // throw UriFormatException, which the last catch logs and rethrows.
            var fileUri = new Uri(commandLineArguments.Output);
            if (!fileUri.IsFile)
            {
                logger.LogError("The given outputpath (output) is not a file");
                throw new FileNotFoundException("The given outputpath (output) is not a file", commandLineArguments.Output);
            }

            var filePath = fileUri.LocalPath;
            var directory = Path.GetDirectoryName(filePath);
            // GetDirectoryName returns null for a root such as C:\, which has no parent folder to
            // create.
            if (directory is null)
            {
                logger.LogError("Invalid file path: {FilePath}", filePath);
                throw new DirectoryNotFoundException($"Directory not found for path: {filePath}");
            }

            Directory.CreateDirectory(directory);

            await File.WriteAllTextAsync(filePath, xmlContent, Encoding.UTF8).ConfigureAwait(true);

            logger.LogInformation("XML saved to: {FilePath}", filePath);
        }
        catch (IOException ex)
        {
            logger.LogError("I/O error occurred while saving XML to file: {Ex}", ex.Message);
        }
        catch (UnauthorizedAccessException ex)
        {
            logger.LogError("Access denied while saving XML to file: {Ex}", ex.Message);
        }
        catch (Exception ex)
        {
            logger.LogError("Unexpected error occurred while saving XML to file: {Ex}", ex.Message);
            throw;
        }
    }
}
