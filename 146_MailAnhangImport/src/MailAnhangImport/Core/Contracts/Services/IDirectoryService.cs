/*
 * Creates a directory at a path, behind an interface.
 */
namespace MailAnhangImport.Core.Contracts.Services;

public interface IDirectoryService
{
    void CreateDirectory(string path);
}
