namespace MailAnhangImport.Core.Contracts.Services;

public interface IFileService
{
    string ReplaceInvalidFileNameChars(string? fileName, string replacement);

    /// <summary>The path itself when no file stands there, else the first free "name (n).ext".</summary>
    string CreateUniqueFilePath(string filePath);

    bool FileExists(string filePath);

    bool TryDeleteFile(string filePath, out Exception? exception);
}
