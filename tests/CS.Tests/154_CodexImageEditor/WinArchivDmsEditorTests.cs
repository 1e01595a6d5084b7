// 154 CodexImageEditor.WinArchivDMS as 006 starts it (its Main with DokumentGUID and the SQL login): the image document
// is checked out of the DMS (DmsFixture: SQL Server stand-in), handed to the editor and checked in when the editor saved
// it, else reset. The editor 065 is WPF and can't run here: where 154 starts it (ProgramData\Codex\Client\Velvelor\Tools\
// CodexImageEditor\CodexImageEditor\CodexImageEditor.exe) the test puts a script that writes the file (its Windows path
// mapped as MONO_IOMAP=all maps it) and exits with 065's exit code.
using System;
using System.Diagnostics;
using System.IO;
using CS.Tests.DMS;
using CS.Tests.Shared;
using Xunit;

namespace CS.Tests.CodexImageEditorWinArchivDms
{
    [Collection("Outlook stand-in")]
    public class WinArchivDmsEditorTests : IClassFixture<DmsFixture>, IDisposable
    {
        static readonly string Editor = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
            @"Codex\Client\Velvelor\Tools\CodexImageEditor\CodexImageEditor\CodexImageEditor.exe").Replace('\\', '/');
        readonly DmsFixture _f;

        public WinArchivDmsEditorTests(DmsFixture f) { _f = f; }

        public void Dispose() => File.Delete(Editor);

        void EditorInstallieren(string neuerInhalt, int exitCode)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Editor));
            File.WriteAllText(Editor, $"#!/bin/sh\nprintf '{neuerInhalt}' > \"$(printf '%s' \"${{1#InputFilePath=}}\" | tr '\\\\' /)\"\nexit {exitCode}\n");
            Process.Start("chmod", $"+x \"{Editor}\"").WaitForExit();
        }

        int Starten(string guid) => (int)typeof(global::CodexImageEditor.WinArchivDMS.CommandLine.CommandLineParser).Assembly.EntryPoint.Invoke(null, new object[]
        {
            new[] { "DokumentGUID=" + guid, "SqlServerName=" + _f.Sql.DataSource, "SqlUserName=" + SqlServerStandIn.User, "SqlPassword=" + SqlServerStandIn.Password, "UserName=tester", "UserId=1", "AppName=DmsTests" },
        });

        string Ablegen()
        {
            string guid = _f.Dms.DokumentHinzufuegen(1, _f.NeueDatei("foto.png", "Bild alt"), "I91", "Foto", "", "", kundeID: "10001");
            Assert.True(_f.Dms.LastError == "", _f.Dms.LastError);
            return guid;
        }

        [Fact]
        public void Gespeichert_BildEingechecktExit1()
        {
            string guid = Ablegen();
            EditorInstallieren("Bild neu", 1);
            Assert.Equal(1, Starten(guid));
            Assert.Null(_f.Dms.GetDokumentCheckout(guid));
            Assert.Equal("Bild neu", File.ReadAllText(_f.Dms.GetDokumentDatei(guid)));
        }

        [Fact]
        public void Abgebrochen_CheckoutZurueckgesetztExit0()
        {
            string guid = Ablegen();
            EditorInstallieren("verworfen", 0);
            Assert.Equal(0, Starten(guid));
            Assert.Null(_f.Dms.GetDokumentCheckout(guid));
            Assert.Equal("Bild alt", File.ReadAllText(_f.Dms.GetDokumentDatei(guid)));
        }

        [Fact]
        public void EditorFehlt_CheckoutZurueckgesetztExitMinus1()
        {
            string guid = Ablegen();
            Dispose();
            Assert.Equal(-1, Starten(guid));
            Assert.Null(_f.Dms.GetDokumentCheckout(guid));
        }

        [Fact]
        public void OhneDokumentGUID_ExitMinus1() => Assert.Equal(-1, Starten(""));
    }
}
