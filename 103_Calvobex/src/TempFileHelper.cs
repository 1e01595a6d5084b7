/*
 * Helpers for a hidden "view" folder under the user's temp directory. They write text files into
 * it, delete files that exist, and point a WebView2 at a URL from any thread.
 */
using System;
using System.IO;

internal static class TempFileHelper
{
    internal static string CreateTempDirectory()
    {
        var tempDirectoryPath = String.Concat(Path.GetTempPath(), @"\");

        // The hidden attribute is set only when the directory has to be created; an existing
        // folder keeps its attributes.
        if (Directory.Exists(tempDirectoryPath) == false)
        {
            var tempDirectoryInfo =
                Directory.CreateDirectory(tempDirectoryPath);

            tempDirectoryInfo.Attributes = FileAttributes.Hidden;
        }

        var viewDirectoryPath = String.Concat(tempDirectoryPath, @"view\");

        if (Directory.Exists(viewDirectoryPath) == false)
        {
            var viewDirectoryInfo =
                Directory.CreateDirectory(viewDirectoryPath);

            viewDirectoryInfo.Attributes = FileAttributes.Hidden;
        }

        // The path ends with a backslash, so callers can append a file name directly.
        return viewDirectoryPath;
    }
    internal static void WriteText(
        string toSavePath,
        string html)
    {            
        File.WriteAllText(toSavePath, html);
    }
    internal static void DeleteFile(string fileName) 
    {
        var exists = File.Exists(fileName);

        if (exists)
            File.Delete(fileName);
    }
    internal static void NavigateTo(
        Microsoft.Web.WebView2.WinForms.WebView2 webView, 
        string navigateUrl) 
    {
        // WebView2 must be set from its UI thread, so calls from other threads wait on Invoke. A
        // malformed URL throws from the Uri constructor.
        if (webView.InvokeRequired)
            webView.Invoke((System.Windows.Forms.MethodInvoker)delegate
            {
                webView.Source = new Uri(navigateUrl);
            });
        else
            webView.Source = new Uri(navigateUrl);            
    }
}
