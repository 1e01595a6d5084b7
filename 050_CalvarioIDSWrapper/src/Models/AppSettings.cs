/*
 * Settings bound from the AppSettings configuration section: the hook URL and the protocol
 * version.
 */
namespace Calvario.IDSWrapper.Models;

public class AppSettings
{
    public required Uri IDSHookURL { get; set; }
    public required string IDSVersion { get; set; }
}
