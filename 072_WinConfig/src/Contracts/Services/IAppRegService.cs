namespace WinConfig.Contracts.Services;

/// <summary>Registration codes with which an employee registers a device for the apps.</summary>
public interface IAppRegService
{
    int GetRegCodeExpirationDays();

    /// <summary>A new code, none of the given ones.</summary>
    string GetNextRegCode(IEnumerable<string> previousRegCodes);
}
