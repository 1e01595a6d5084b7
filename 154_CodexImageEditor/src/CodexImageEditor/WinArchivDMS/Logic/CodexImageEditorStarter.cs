/*
 * Builds the path of the image editor executable, checks that it exists, and runs it through
 * ProgramRunner with the input file and beta flag as arguments. It returns the editor's exit code.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using CodexImageEditor.WinArchivDMS.Helpers;

namespace CodexImageEditor.WinArchivDMS.Logic
{
    internal class CodexImageEditorStarter
    {
        public async Task<int> RunCodexImageEditorAsync(string inputFilePath, bool beta)
        {
            string editorFileName = "CodexImageEditor.exe";
            // A fixed folder below the machine-wide application data directory.
            string editorFolder =
                Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                    @"Codex\Client\Velvelor\Tools\CodexImageEditor\CodexImageEditor");
            string editorFilePath = Path.Combine(editorFolder, editorFileName);

            // Fails before any process is started, so the caller gets an exception instead of an
            // exit code.
            if (!File.Exists(editorFilePath))
            {
                throw new FileNotFoundException(
                    "Die Programm-Datei " + editorFilePath + " wurde nicht gefunden.");
            }

            // Example: a path of C:\a b.png with beta false gives InputFilePath="C:\a b.png"
            // Beta=False. The quotes keep spaces in the path together, and a bool formats as True
            // or False.
            var cmdLineArgs = $"InputFilePath=\"{inputFilePath}\" Beta={beta}";

            return await ProgramRunner.RunProgramAsync(editorFilePath, cmdLineArgs);
        }
    }
}
