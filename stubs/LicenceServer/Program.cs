// Stand-in for the vendor's admin web service and licence web server (not available here).
// It listens on 127.0.0.1 and ALWAYS refuses: licence lists come back empty (no licence) and every
// other request is answered 403 "not registered". It holds no licence, key or customer data.
using System;
using System.Net;
using System.Text;
using System.Threading;

namespace LicenceServer
{
    public static class Program
    {
        public const string DefaultPrefix = "http://127.0.0.1:47311/";

        public static void Main(string[] args)
        {
            var prefix = args.Length > 0 ? args[0] : DefaultPrefix;
            Start(prefix);
            Console.WriteLine("LicenceServer (refuses every licence) listening on " + prefix);
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>Starts listening on the prefix (e.g. http://127.0.0.1:47311/) and serves on a background thread.</summary>
        public static HttpListener Start(string prefix)
        {
            var listener = new HttpListener();
            listener.Prefixes.Add(prefix);
            listener.Start();
            var thread = new Thread(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext ctx;
                    try { ctx = listener.GetContext(); } catch (Exception) { break; }
                    try { Answer(ctx); } catch (Exception) { }
                }
            }) { IsBackground = true };
            thread.Start();
            return listener;
        }

        private static void Answer(HttpListenerContext ctx)
        {
            var path = ctx.Request.Url.AbsolutePath;
            Console.WriteLine(ctx.Request.HttpMethod + " " + path);
            string body;
            if (ctx.Request.HttpMethod == "GET" && path.IndexOf("GetLicenses", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                // No customer holds a licence here.
                ctx.Response.StatusCode = 200;
                ctx.Response.ContentType = "application/json";
                body = "[]";
            }
            else
            {
                ctx.Response.StatusCode = 403;
                ctx.Response.ContentType = "text/plain; charset=utf-8";
                body = "Kunde nicht registriert: keine Lizenz vorhanden.";
            }
            var bytes = Encoding.UTF8.GetBytes(body);
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }
    }
}
