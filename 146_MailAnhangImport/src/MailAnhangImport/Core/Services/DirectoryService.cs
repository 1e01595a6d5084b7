/*
 * Creates the directory and any missing parents; an existing directory is no error.
 */
using System.IO;
using MailAnhangImport.Core.Contracts.Services;

namespace MailAnhangImport.Core.Services;

public class DirectoryService : IDirectoryService
{
    public void CreateDirectory(string path) => Directory.CreateDirectory(path);
}
