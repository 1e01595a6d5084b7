' Runs the converter program under Mono with a fresh temp working folder for each test instance
' and checks the files it writes and its exit code. Run quotes each Name=Value argument, returns
' standard output through its ByRef parameter and returns the exit code as a signed number. The
' input is a plain-text preview whose form feeds separate pages, and the PDF test reads those
' pages back with PdfPig.
Imports System.Diagnostics
Imports System.IO
Imports Xunit

Namespace LLToPDFConverter

    ''' <summary>LLToPDFConverter.exe as 031's LLFileConverter starts it, on a preview file in the stand-in's plain-text form.</summary>
    Public Class LLToPDFConverterTests

        ''' <summary>
        ''' The program is taken from the Debug build output of the converter project under the
        ''' repository root.
        ''' </summary>
        Private Shared ReadOnly Dir As String = Path.Combine([Shared].SqlServerStandIn.RepoRoot, "140_Classes", "src", "bin", "Debug", "net48")
        ''' <summary>
        ''' A unique folder per test instance, also used as the process's working folder.
        ''' </summary>
        Private ReadOnly _dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ll" & Guid.NewGuid().ToString("N"))).FullName

        Private Function Run(ByRef strOutput As String, ParamArray args As String()) As Integer
            Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Dir, "LLToPDFConverter.exe") & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = _dir}
            Dim p = Process.Start(psi)
            strOutput = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' Exit codes come back as 0 to 255; values above 127 are mapped to negatives, so an
            ' exit of 255 reads as -1.
            Return If(p.ExitCode > 127, p.ExitCode - 256, p.ExitCode)
        End Function

        <Fact>
        Public Sub ConvertsThePreviewToPdfAndText()
            Dim strLL = Path.Combine(_dir, "rechnung.ll")
            ' Two pages split by the form feed; the first holds two lines.
            File.WriteAllText(strLL, "Rechnung 4711" & vbLf & "Müller Bau" & vbFormFeed & "Summe 399,00 €" & vbLf)
            Dim strOut = ""

            Assert.Equal(0, Run(strOut, "LLFilePath=" & strLL, "PDFFilePath=" & Path.Combine(_dir, "pdf", "r.pdf"), "TextFilePath=" & Path.Combine(_dir, "txt", "r.txt"), "PDFParams=PDF.Author=Codex"))

            Using pdf = UglyToad.PdfPig.PdfDocument.Open(Path.Combine(_dir, "pdf", "r.pdf"))
                ' PdfPig's page text joins the lines without the line feed, giving "Rechnung
                ' 4711Müller Bau".
                Assert.Equal({"Rechnung 4711Müller Bau", "Summe 399,00 €"}, pdf.GetPages().Select(Function(p) p.Text))
            End Using
            ' The text output equals the input, form feed included.
            Assert.Equal(File.ReadAllText(strLL), File.ReadAllText(Path.Combine(_dir, "txt", "r.txt")))
        End Sub

        <Fact>
        Public Sub BareOutputFileName_IsWrittenToTheWorkingFolder()
            Dim strLL = Path.Combine(_dir, "rechnung.ll")
            File.WriteAllText(strLL, "Rechnung 4711" & vbLf)
            Dim strOut = ""

            ' A bare file name is resolved against the working folder that Run sets.
            Assert.Equal(0, Run(strOut, "LLFilePath=" & strLL, "TextFilePath=r.txt"))

            Assert.Equal(File.ReadAllText(strLL), File.ReadAllText(Path.Combine(_dir, "r.txt")))
        End Sub

        <Theory>
        <InlineData("Parameter 'LLFilePath' fehlt.", "PDFFilePath={dir}/r.pdf")>
        <InlineData("Parameter 'PDFFilePath' fehlt.", "LLFilePath={dir}/r.ll")>
        <InlineData("LL-Dateipfad {dir}/fehlt.ll nicht gefunden.", "LLFilePath={dir}/fehlt.ll", "TextFilePath={dir}/r.txt")>
        Public Sub MissingArgumentOrFile_PrintsItsMessage_AndGivesMinus1(strMessage As String, ParamArray args As String())
            Dim strOut = ""
            ' {dir} is replaced by the temp folder in the arguments and in the expected message
            ' alike.
            Assert.Equal(-1, Run(strOut, args.Select(Function(a) a.Replace("{dir}", _dir)).ToArray()))
            Assert.Equal(strMessage.Replace("{dir}", _dir), strOut.Trim())
        End Sub

    End Class

End Namespace
