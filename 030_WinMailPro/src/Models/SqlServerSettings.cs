/*
 * Holds SQL Server connection values as plain strings: server, user and password.
 */
using Microsoft.EntityFrameworkCore;
namespace WinMailPro.Models;
public class SqlServerSettings
{
    public string SqlServer { get; set; }
    public string SqlUser { get; set; }
    public string SqlPasswort { get; set; }
}
