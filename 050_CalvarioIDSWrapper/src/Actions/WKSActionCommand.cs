/*
 * Sends the cart file at the stored path through IDSClient and returns the shop's redirect URL as
 * the command result.
 */
using Calvario.IDSWrapper.Clients;

namespace Calvario.IDSWrapper.Actions;

public class WKSActionCommand : IIDSActionCommand
{
    private readonly IDSClient client;
    private readonly string filePath;

    public WKSActionCommand(IDSClient client, string filePath)
    {
        this.client = client ?? throw new ArgumentNullException(nameof(client));
        this.filePath = filePath ?? throw new ArgumentNullException(nameof(filePath));
    }

    public async Task<string> ExecuteAsync()
    {
        var redirectURL = await client.SendCartToShopAsync(filePath).ConfigureAwait(true);
        // A missing redirect becomes an empty string, which MainForm's blank check treats as
        // failure.
        return redirectURL ?? string.Empty;
    }
}
