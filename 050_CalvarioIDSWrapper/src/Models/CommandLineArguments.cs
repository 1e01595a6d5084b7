/*
 * Values parsed from the command line in Main. FilePath is optional and is checked only for WKS.
 */
namespace Calvario.IDSWrapper.Models;

public class CommandLineArguments
{
    public required string StoreURL { get; init; }

    public required string Username { get; init; }

    public required string Password { get; init; }

    public required string Action { get; init; }

    public required string Output { get; init; }

    public string? FilePath { get; init; }
}
