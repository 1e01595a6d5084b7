/*
 * File system helpers for the import: cleaning file names, finding a free path, and checking and
 * deleting files.
 */
using System.IO;
using MailAnhangImport.Core.Contracts.Services;

namespace MailAnhangImport.Core.Services;

public class FileService : IFileService
{
    /// <summary>
    /// Splits at every invalid character and joins the parts with the replacement; for example,
    /// "a:b?.pdf" with "_" gives "a_b_.pdf", and null gives "".
    /// </summary>
    public string ReplaceInvalidFileNameChars(string? fileName, string replacement) =>
        string.Join(replacement, (fileName ?? "").Split(Path.GetInvalidFileNameChars().Concat(@"\/:*?""<>|").ToArray()));

    public string CreateUniqueFilePath(string filePath)
    {
        var extension = Path.GetExtension(filePath);
        var uniqueFilePath = filePath;
        // Each try is built from the original path, so when "x.pdf" and "x (1).pdf" exist, the
        // result is "x (2).pdf".
        for (var n = 1; File.Exists(uniqueFilePath); n++)
            uniqueFilePath = $"{filePath[..^extension.Length]} ({n}){extension}";
        return uniqueFilePath;
    }

    public bool FileExists(string filePath) => File.Exists(filePath);

    public bool TryDeleteFile(string filePath, out Exception? exception)
    {
        exception = null;
        try
        {
            File.Delete(filePath);
            return true;
        }
        catch (Exception ex)
        {
            exception = ex;
            return false;
        }
    }
}
