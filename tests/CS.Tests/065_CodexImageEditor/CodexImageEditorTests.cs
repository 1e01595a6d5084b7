// 065 CodexImageEditor (WPF; its window is traced, see README): the command line as 154 passes it, and the name of a
// saved copy ("Als Kopie speichern").
using System.IO;
using CodexImageEditor.CommandLine;
using CodexImageEditor.Helpers;
using Xunit;

namespace CS.Tests.CodexImageEditor
{
    public class CodexImageEditorTests
    {
        [Fact]
        public void Kommandozeile_Wie154SieUebergibt()
        {
            var args = CommandLineParser.Parse(new[] { @"InputFilePath=C:\ProgramData\Auscheckordner\foto.png", "Beta=True" });
            Assert.Equal(@"C:\ProgramData\Auscheckordner\foto.png", args.InputFilePath);
            Assert.True(args.Beta);
        }

        [Fact]
        public void KopieDateiname_ErsterFreierName()
        {
            string ordner = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "bildkopie-" + Path.GetRandomFileName())).FullName;
            string bild = Path.Combine(ordner, "foto.png");
            Assert.Equal(Path.Combine(ordner, "foto-Kopie.png"), FileHelper.GetCopyFileName(bild));
            File.WriteAllText(Path.Combine(ordner, "foto-Kopie.png"), "");
            File.WriteAllText(Path.Combine(ordner, "foto-Kopie-2.png"), "");
            Assert.Equal(Path.Combine(ordner, "foto-Kopie-3.png"), FileHelper.GetCopyFileName(bild));
        }
    }
}
