/*
 * Builds random codes from a reduced alphabet and draws again until the code differs from every
 * previous one.
 */
using System.Security.Cryptography;
using WinConfig.Contracts.Services;

namespace WinConfig.Services;

/// <summary>Registration codes: eight random letters and digits (none that can be mistaken for another), valid for
/// two weeks.</summary>
public class AppRegService : IAppRegService
{
    private const int RegCodeExpirationDays = 14;
    private const int RegCodeLength = 8;
    private const string RegCodeCharacters = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789";

    public int GetRegCodeExpirationDays() => RegCodeExpirationDays;

    public string GetNextRegCode(IEnumerable<string> previousRegCodes)
    {
        // Null entries are dropped and the comparison ignores case, so a previous "abcd2345" also
        // blocks "ABCD2345".
        var previous = new HashSet<string>(previousRegCodes.Where(code => code != null), StringComparer.OrdinalIgnoreCase);
        string regCode;
        do
            regCode = new string(Enumerable.Range(0, RegCodeLength).Select(_ => RegCodeCharacters[RandomNumberGenerator.GetInt32(RegCodeCharacters.Length)]).ToArray());
        while (previous.Contains(regCode));
        return regCode;
    }
}
