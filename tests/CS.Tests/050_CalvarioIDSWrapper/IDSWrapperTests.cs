// 050 IDSWrapper, action WKS against the IDS shop stand-in (stubs/IDSShop): the typed client as Program registers it
// (no automatic redirects) posts the cart; the shop's page (what MainForm's WebView2 shows) holds the priced cart in the
// form that posts it back to the hook URL. The WebView2 form and its hook capture are Windows-only (traced): the body
// posted to the hook goes to MainForm's own step that parses it and saves the cart (HandleMultipartRequest).
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Reflection;
using System.Runtime.Serialization;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Calvario.IDSWrapper;
using Calvario.IDSWrapper.Actions;
using Calvario.IDSWrapper.Clients;
using Calvario.IDSWrapper.Models;
using CS.Tests.Shared;
using Microsoft.Extensions.Logging.Abstractions;
using Xunit;

namespace CS.Tests.IDSWrapperTests
{
    /// <summary>
    /// Class fixture that starts the IDSShop stub as a child dotnet process with its data file and
    /// writes the cart the commands send. Dispose stops the process and deletes both temp files.
    /// </summary>
    public class IDSShop : IDisposable
    {
        public readonly string Url;
        public readonly string Cart = Path.GetTempFileName();
        readonly string _data = Path.GetTempFileName();
        readonly Process _process;

        public IDSShop()
        {
            // Customer huber with password geheim, and the prices 12.5 and 1.2 of articles 123 and
            // 4567, which the priced cart must carry.
            File.WriteAllText(_data, @"{ ""kunden"": { ""huber"": ""geheim"" }, ""artikel"": { ""123"": 12.5, ""4567"": 1.2 } }");
            File.WriteAllText(Cart, "<Warenkorb><Order><OrderItem><ArtNo>123</ArtNo><Qty>4</Qty></OrderItem><OrderItem><ArtNo>4567</ArtNo><Qty>10</Qty></OrderItem></Order></Warenkorb>");
            // With port 0 the stub picks its own port. Standard output is redirected, which needs
            // UseShellExecute false, so the address the stub prints can be read.
            _process = Process.Start(new ProcessStartInfo("dotnet", $"\"{Path.Combine(SqlServerStandIn.RepoRoot, "stubs/IDSShop/bin/Debug/net10.0/IDSShop.dll")}\" --port 0 --data \"{_data}\"")
            { UseShellExecute = false, RedirectStandardOutput = true });
            Url = Regex.Match(_process.StandardOutput.ReadLine() ?? "", @"http://\S+").Value;
        }

        /// <summary>
        /// Builds a command as Program does, with user huber and the given password in both the
        /// client and the arguments. The hook URL is the fixed address that the shop's form must
        /// post back to.
        /// </summary>
        public IIDSActionCommand Command(string action, string password) =>
            IDSACtionCommandFactory.Create(action,
                new IDSClient(NullLogger<IDSClient>.Instance, new AppSettings { IDSHookURL = new Uri("http://localhost/ids-hook/"), IDSVersion = "2.5" },
                    new HttpClient(new HttpClientHandler { AllowAutoRedirect = false }), "huber", password, Url),
                new CommandLineArguments { StoreURL = Url, Username = "huber", Password = password, Action = action, Output = "file:///tmp/out.xml", FilePath = Cart });

        public void Dispose()
        {
            // Caught so that the temp files are still deleted.
            try { _process.Kill(); _process.WaitForExit(5000); } catch (InvalidOperationException) { }
            File.Delete(_data);
            File.Delete(Cart);
        }
    }

    public class IDSWrapperTests : IClassFixture<IDSShop>
    {
        private readonly IDSShop _shop;

        public IDSWrapperTests(IDSShop shop) => _shop = shop;

        [Fact]
        public async Task Wks_PostsTheCart_ShopPageReturnsItPricedToTheHook()
        {
            // The result is the shop's redirect to a session page.
            string redirect = await _shop.Command("wks", "geheim").ExecuteAsync();

            Assert.StartsWith(_shop.Url + "session/", redirect);
            string page = await new HttpClient().GetStringAsync(redirect);
            Assert.Contains("action=\"http://localhost/ids-hook/\"", page);
            // The page holds the cart HTML-escaped. Line breaks and spaces are dropped so that its
            // layout does not matter.
            Assert.Contains("&lt;ArtNo&gt;123&lt;/ArtNo&gt;&lt;NetPrice&gt;12.5&lt;/NetPrice&gt;", page.Replace("\r", "").Replace("\n", "").Replace(" ", ""));
        }

        [Fact]
        public async Task ShopPostsTheCartToTheHook_ItsXmlIsSavedToOutput()
        {
            // Upper-case WKS is accepted just like wks above.
            string page = await new HttpClient().GetStringAsync(await _shop.Command("WKS", "geheim").ExecuteAsync());
            string cart = WebUtility.HtmlDecode(Regex.Match(page, "name=\"warenkorb\" value=\"([^\"]*)\"").Groups[1].Value);
            // the shop's form posted to the hook URL, as the browser sends it (multipart/form-data)
            var body = new MultipartFormDataContent { { new StringContent(cart), IDSFormField.Cart.ToString() } };
            // This directory does not exist yet, so the handler has to create it.
            string output = Path.Combine(Path.GetTempPath(), "ids-" + Guid.NewGuid().ToString("N"), "out.xml");
            // GetUninitializedObject skips MainForm's constructor, so no window or WebView2 is
            // created. Only the two fields the handler reads are set.
            var form = (MainForm)FormatterServices.GetUninitializedObject(typeof(MainForm));
            typeof(MainForm).GetField("logger", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form, NullLogger<MainForm>.Instance);
            typeof(MainForm).GetField("commandLineArguments", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form,
                new CommandLineArguments { StoreURL = _shop.Url, Username = "huber", Password = "geheim", Action = "WKS", Output = new Uri(output).AbsoluteUri });

            // The bytes and the content type, with its multipart boundary, make up the hook
            // request. Awaiting the returned Task lets the handler finish writing before the
            // asserts.
            await (Task)typeof(MainForm).GetMethod("HandleMultipartRequest", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(form, new object[] { new MemoryStream(await body.ReadAsByteArrayAsync()), body.Headers.ContentType.ToString() });

            Assert.Contains("<NetPrice>12.5</NetPrice>", cart);
            Assert.Equal(cart, File.ReadAllText(output));
            Directory.Delete(Path.GetDirectoryName(output), true);
        }

        [Fact]
        public async Task WrongPassword_NoRedirect()
        {
            // A refused login returns an empty string, not an exception.
            Assert.Equal("", await _shop.Command("WKS", "falsch").ExecuteAsync());
        }

        [Fact]
        public void OtherAction_NotSupported()
        {
            // The factory rejects the action when the command is built, before any request is
            // sent.
            Assert.Equal("Action 'AS' is not supported.", Assert.Throws<NotSupportedException>(() => _shop.Command("AS", "geheim")).Message);
        }
    }
}
