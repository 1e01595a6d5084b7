/*
 * Provides helpers for the licence tests. LicenceServerForTests starts LicenceServer.Program once
 * per run, on first use, at a free loopback port. TestHttp finds such ports and can serve one
 * fixed JSON body. TestSettings is a dictionary-backed ISettings whose two-part keys are joined as
 * category_key. OfflineChecker always reports no internet connection.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Calvario.Configuration.Contract;
using Calvario.INetConCheck.Contract;

namespace CS.Tests.Licence
{
    /// <summary>The licence server stand-in (stubs/LicenceServer), started once per test run on a free port.</summary>
    public static class LicenceServerForTests
    {
        /// <summary>
        /// A Lazy&lt;T&gt; built from a factory alone runs that factory once, even when several
        /// tests read Url at the same time. The server therefore starts only on the first access.
        /// </summary>
        private static readonly Lazy<string> _url = new Lazy<string>(() =>
        {
            var url = TestHttp.FreeUrl();
            LicenceServer.Program.Start(url);
            return url;
        });

        public static string Url => _url.Value;
    }

    public static class TestHttp
    {
        public static string FreeUrl()
        {
            // Port 0 lets the operating system pick a free port. The listener is stopped at once
            // so the URL can be bound by someone else.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            var port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return $"http://127.0.0.1:{port}/";
        }

        /// <summary>A test's own server that answers every request with the given JSON (used for expired licences only).</summary>
        public static string ServeJson(string json)
        {
            var url = FreeUrl();
            var listener = new HttpListener();
            listener.Prefixes.Add(url);
            listener.Start();
            // The thread is a background thread, so it does not keep the test process alive. Each
            // request, whatever its path or method, gets the same JSON body.
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    // GetContext blocks until the next request arrives.
                    var ctx = listener.GetContext();
                    var bytes = Encoding.UTF8.GetBytes(json);
                    ctx.Response.ContentType = "application/json";
                    ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    ctx.Response.Close();
                }
            }) { IsBackground = true }.Start();
            return url;
        }
    }

    /// <summary>Settings store in memory; keys as UserDbSettings composes them ("category_key").</summary>
    public class TestSettings : ISettings
    {
        private readonly Dictionary<string, string> _values = new Dictionary<string, string>();

        public TestSettings(params (string Key, string Value)[] values)
        {
            // For duplicate keys, the last value wins.
            foreach (var v in values) _values[v.Key] = v.Value;
        }

        public bool TryReadSetting<TValue>(string key, out TValue value)
        {
            var found = _values.TryGetValue(key, out var s);
            // The cast through object succeeds only when TValue is string or object; any other
            // type throws InvalidCastException. A missing key yields default and false.
            value = found ? (TValue)(object)s : default;
            return found;
        }

        /// <summary>
        /// Joins category and key with an underscore, the same way both WriteSetting overloads
        /// store them.
        /// </summary>
        public bool TryReadSetting<TValue>(string category, string key, out TValue value) => TryReadSetting(category + "_" + key, out value);

        /// <summary>
        /// Values are stored as their ToString text, and a null value is stored as null.
        /// </summary>
        public void WriteSetting<TValue>(string key, TValue value, UserScope userScope) => _values[key] = value?.ToString();

        public void WriteSetting<TValue>(string category, string key, TValue value, UserScope userScope) => _values[category + "_" + key] = value?.ToString();
    }

    public class OfflineChecker : IINetConChecker
    {
        public bool IsConnectedToInternet() => false;
    }
}
