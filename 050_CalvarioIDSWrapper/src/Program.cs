/*
 * Parses command-line pairs, validates them, builds a generic host and runs the WinForms MainForm
 * resolved from it. Arguments are read as --key value pairs, checked for the common required keys
 * and for the keys each action needs, and packed into a CommandLineArguments singleton. The
 * container wires AppSettings from appsettings.json, a typed IDSClient over an HttpClient that
 * does not follow redirects, and a transient command built by the factory, which MainForm
 * receives. Any validation failure prints to standard error and exits with code 1.
 */
using Calvario.IDSWrapper.Actions;
using Calvario.IDSWrapper.Clients;
using Calvario.IDSWrapper.Models;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Options;

namespace Calvario.IDSWrapper;

static class Program
{
    /// <summary>
    ///  The main entry point for the application.
    /// </summary>
    [STAThread]
    public static void Main(string[] args)
    {
        // Every token starting with -- that has a following token becomes a key, with that
        // following token as its value, even if the value itself starts with --. For example, the
        // args --a --b v give --a = --b and --b = v. Keys are case-sensitive, and a repeated key
        // makes ToDictionary throw.
        var dict = args
            .Select((arg, index) => new { arg, index })
            .Where(x => x.arg.StartsWith("--", StringComparison.Ordinal) && x.index + 1 < args.Length)
            .ToDictionary(x => x.arg, x => args[x.index + 1]);

        dict.TryGetValue("--storeurl", out var storeurl);
        dict.TryGetValue("--username", out var username);
        dict.TryGetValue("--password", out var password);
        dict.TryGetValue("--action", out var action);
        dict.TryGetValue("--output", out var output);
        if (string.IsNullOrWhiteSpace(storeurl))
        {
            Console.Error.WriteLine("Missing required storeurl argument.");
            Environment.Exit(1);
        }

        if (string.IsNullOrWhiteSpace(username) ||
            string.IsNullOrWhiteSpace(password) ||
            string.IsNullOrWhiteSpace(action) ||
            string.IsNullOrWhiteSpace(output))
        {
            Console.Error.WriteLine("Missing required username, password, action or output argument.");
            Environment.Exit(1);
        }

        // Action names match case-insensitively here. The factory accepts only WKS, so other names
        // pass this check but fail with NotSupportedException when MainForm is resolved.
        var requiredArgsPerAction = new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase)
        {
            { "WKS", ["--filepath"] },
            { "AS", ["--search"] },
            { "SV", [] },
            { "LI", [] },
            { "WKE", [] },
            { "ADL", ["--articlenumber"] }
        };

        if (!requiredArgsPerAction.ContainsKey(action))
        {
            Console.Error.WriteLine($"Invalid action parameter: {action}");
            Environment.Exit(1);
        }

        // Validate that from each action the hard dependencies are defined in the arguments,
        // action cannot be executed if required parameters are missing
        foreach (var requiredArg in requiredArgsPerAction[action])
        {
            if (!dict.TryGetValue(requiredArg, out var value) || string.IsNullOrWhiteSpace(value))
            {
                Console.Error.WriteLine($"Missing required parameter {requiredArg} for action {action}");
                Environment.Exit(1);
            }
        }

        // FilePath stays null when --filepath was not given.
        var clientArgs = new CommandLineArguments
        {
            StoreURL = storeurl,
            Username = username,
            Password = password,
            Action = action,
            FilePath = dict.GetValueOrDefault("--filepath"),
            Output = output
        };

        var host = Host.CreateDefaultBuilder(args)
            .ConfigureAppConfiguration((context, config) =>
            {
                config.SetBasePath(AppContext.BaseDirectory);
                // appsettings.json must sit next to the executable; without it, Build throws.
                config.AddJsonFile("appsettings.json", optional: false, reloadOnChange: true);
            })
            .ConfigureLogging((context, logging) => { logging.SetMinimumLevel(LogLevel.Debug); })
            .ConfigureServices((context, services) =>
            {
                services.Configure<AppSettings>(context.Configuration.GetSection("AppSettings"));
                services.AddSingleton(clientArgs);

                // Typed-client registration: the lambda receives the factory-made HttpClient and
                // builds IDSClient from the options value and the parsed arguments.
                services.AddHttpClient<IDSClient, IDSClient>((httpClient, sp) =>
                {
                    var appSettings = sp.GetRequiredService<IOptions<AppSettings>>().Value;
                    var clientargs = sp.GetRequiredService<CommandLineArguments>();
                    return new(
                        sp.GetRequiredService<ILogger<IDSClient>>(),
                        appSettings,
                        httpClient,
                        clientargs.Username!,
                        clientargs.Password!,
                        clientargs.StoreURL!
                    );
                }).ConfigurePrimaryHttpMessageHandler(() =>
                {
                    // Redirects are not followed, so SendCartToShopAsync sees the 3xx response and
                    // reads its Location header.
                    var handler = new HttpClientHandler()
                    {
                        AllowAutoRedirect = false
                    };
                    return handler;
                });

                // Exposes the bound options value directly, because MainForm takes AppSettings
                // rather than IOptions.
                services.AddSingleton(sp =>
                {
                    return sp.GetRequiredService<IOptions<AppSettings>>().Value;
                });

                services.AddTransient(sp =>
                {
                    var client = sp.GetRequiredService<IDSClient>();
                    var client_args = sp.GetRequiredService<CommandLineArguments>();
                    return IDSACtionCommandFactory.Create(client_args.Action!, client, client_args);
                });

                services.AddTransient<MainForm>();
            }).Build();
        // Runs before MainForm is resolved because WinForms high-DPI and visual-style settings
        // must be applied before any control is created.
        ApplicationConfiguration.Initialize();
        Application.Run(host.Services.GetRequiredService<MainForm>());
    }
}
