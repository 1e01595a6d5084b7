/*
 * Derives the project folder from the application base directory on first access and caches the
 * result.
 */
using System.Text.RegularExpressions;

namespace AbgleichVelvelor.Console.Utils;

public static class ProjectSourcePath
{
    private static string? lazyValue;
    public static string Value
    {
        get
        {
            return lazyValue ?? (lazyValue = GetProjectSourcePath());
        }
    }

    private static string GetProjectSourcePath()
    {
        // Every match is removed, so for example C:\src\Proj\bin\x64\Debug\app\ becomes
        // C:\src\Proj\.
        var projectAssemblyDirectory = new Regex(@"\\bin(\\x86|\\x64)?\\(Debug|Release)(\\[a-zA-Z0-9.]*)?", RegexOptions.Compiled)
            .Replace(AppContext.BaseDirectory, string.Empty);
        return projectAssemblyDirectory;
    }
}
