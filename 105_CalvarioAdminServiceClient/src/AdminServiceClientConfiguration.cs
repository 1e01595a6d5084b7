/*
 * Defines a configuration class holding one settable string endpoint, with no defaults or
 * validation.
 */
using Newtonsoft.Json;
using System.Net.Http;
using Calvario.Mapping;
using Calvario.AdminServiceClient.Contract;
using Ardalis.Result;
using System.Net.Http.Headers;
using static Calvario.Mapping.StringKeyHttpEndpoints;

namespace Calvario.AdminServiceClient;

public class AdminServiceClientConfiguration
{
    /// <summary>
    /// Stays null until a caller assigns it.
    /// </summary>
    public string Endpoint { get; set; }
}
