/*
 * Maps an action name from the command line to a runnable command. Only WKS is recognized: a blank
 * name throws ArgumentNullException and any other name throws NotSupportedException.
 */
using Calvario.IDSWrapper.Clients;
using Calvario.IDSWrapper.Models;

namespace Calvario.IDSWrapper.Actions;

public static class IDSACtionCommandFactory
{
    public static IIDSActionCommand Create(string action, IDSClient client, CommandLineArguments arguments)
    {
        if (string.IsNullOrWhiteSpace(action))
        {
            throw new ArgumentNullException(nameof(action));
        }
        ArgumentNullException.ThrowIfNull(client);
        ArgumentNullException.ThrowIfNull(arguments);

        // Upper-casing with the invariant culture lets "wks" or "Wks" match as well.
        if (action.ToUpperInvariant() == "WKS")
        {
            // A blank path is rejected here, before the command is built, because the command's
            // constructor only rejects null.
            if (string.IsNullOrWhiteSpace(arguments.FilePath))
            {
                throw new ArgumentException("Missing required parameter --filePath for action WKS.");
            }
            return new WKSActionCommand(client, arguments.FilePath);
        }

        throw new NotSupportedException($"Action '{action}' is not supported.");
    }
}
