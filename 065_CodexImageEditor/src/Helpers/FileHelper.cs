/*
 * Wraps the open dialog and file reads used by the app, and builds copy names that do not clash
 * with existing files.
 */
using System.IO;
using System.Text;
using Microsoft.Win32;

namespace CodexImageEditor.Helpers;

public static class FileHelper {
    public static bool ShowOpenFileDialog(out string filePath) {
        var openFileDialog = new OpenFileDialog() {
            Multiselect = false,
            Filter = $"Bilddateien|*.jpg;*.jpeg;*.png"
        };

        var result = openFileDialog.ShowDialog();
        filePath = openFileDialog.FileName;
        // ShowDialog returns a nullable bool, and both null and false mean no file was chosen.
        return result is true;
    }
    public static MemoryStream OpenAsStream(string path) {
        var memoryStream = new MemoryStream();
        using (var fileStream = File.OpenRead(path)) {
            // The returned stream is positioned at its end after the copy, so a reader must seek
            // to 0 first.
            fileStream.CopyTo(memoryStream);
            return memoryStream;
        }
    }
    public static FileStream OpenAsFileStream(string path) {
        return File.OpenRead(path);
    }
    public static byte[] OpenAsByteArray(string path) {
        return File.ReadAllBytes(path);
    }
    public static void Copy(string sourceFile, string destFile, bool overwrite = false) {
        File.Copy(sourceFile, destFile, overwrite);
    }
    public static string GetCopyFileName(string originalFile) {
        StringBuilder sb = new StringBuilder(Path.Combine(Path.GetDirectoryName(originalFile) ?? "", Path.GetFileNameWithoutExtension(originalFile)));
        sb.Append("-Kopie");
        var i = 1;
        // For C:\a\b.jpg, i=1 tests b-Kopie.jpg. If that exists, i=2 tests b-Kopie-2.jpg, and so
        // on until a free name is found. A "-1" suffix never appears.
        while (File.Exists(sb.ToString() + (i > 1 ? "-" + i : string.Empty) + Path.GetExtension(originalFile))) { i++; }
        sb.Append(i > 1 ? "-" + i : string.Empty);
        sb.Append(Path.GetExtension(originalFile));

        return sb.ToString();
    }
}
