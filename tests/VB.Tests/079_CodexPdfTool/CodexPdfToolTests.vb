' Runs the PDF command-line program as a separate mono process, one call per action given as
' Name=Value arguments, and checks its exit code and the files it writes. Run quotes every
' argument, always adds ShowMsgBoxes=0, waits for the process and maps exit codes above 127 back
' to negative numbers, so a result of -1 compares as -1. Text reuses the ExportText action to read
' a PDF back as text, which several tests use to confirm that page content survived merging,
' attaching or background changes. Each test instance gets its own temporary directory in _tmp, so
' outputs of different tests do not collide.
Imports System.Diagnostics
Imports System.IO
Imports Xunit

Namespace CodexPdfTool

    ''' <summary>CalvarioPdfTool.exe as 031's caller starts it (Name=Value …, ShowMsgBoxes=0), on PDFs made for the tests.</summary>
    Public Class CodexPdfToolTests

        ''' <summary>
        ''' Folder of the test assembly; the exe and the 079_CodexPdfTool data folder are expected
        ''' beside it.
        ''' </summary>
        Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(CodexPdfToolTests).Assembly.Location)
        Private Shared ReadOnly Data As String = Path.Combine(Dir, "079_CodexPdfTool")
        ''' <summary>
        ''' Per instance, and xUnit creates one instance per test, so every test writes into a fresh
        ''' GUID-named directory; nothing here deletes it.
        ''' </summary>
        Private ReadOnly _tmp As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cpt" & Guid.NewGuid().ToString("N"))).FullName

        Private Shared Function Run(ParamArray args As String()) As Integer
            ' Standard output is redirected and then read to the end before WaitForExit, so output
            ' filling the pipe cannot block the child.
            Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Dir, "CalvarioPdfTool.exe") & """ ShowMsgBoxes=0 " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Dim p = Process.Start(psi)
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' Unix reports exit codes as 0 to 255: 255 becomes -1, while counts such as 2 or 3
            ' stay as they are.
            Return If(p.ExitCode > 127, p.ExitCode - 256, p.ExitCode)
        End Function

        Private Function Text(pdf As String) As String
            ' The assertion inside fails the calling test here if the export fails, before the
            ' file is read.
            Assert.Equal(0, Run("Action=ExportText", "PdfFilePath=" & pdf, "OutputDirectory=" & _tmp, "TextFileName=t.txt"))
            Return File.ReadAllText(Path.Combine(_tmp, "t.txt"))
        End Function

        <Fact>
        Public Sub Merge_InTheOrderGiven_ThenExportText()
            Dim strTarget = Path.Combine(_tmp, "neu", "gesamt.pdf")
            ' PdfFileNames fixes the order, so zwei.pdf's page comes before eins.pdf's; the folder
            ' neu does not exist yet and the call still returns 0.
            Assert.Equal(0, Run("Action=Merge", "PdfFilePath=" & strTarget, "InputDirectory=" & Data, "PdfFileNames=zwei.pdf;eins.pdf"))
            ' Splitting on both CRLF and LF with empty entries removed keeps the check independent
            ' of the line endings written.
            Assert.Equal({"Zweites Dokument", "Rechnung 4711 Seite eins"}, Text(strTarget).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
            ' the target is never overwritten
            Assert.Equal(-1, Run("Action=Merge", "PdfFilePath=" & strTarget, "InputDirectory=" & Data, "PdfFileNames=eins.pdf"))
        End Sub

        <Fact>
        Public Sub Merge_AllPdfsOfARelativeInputDirectory()
            Dim strCwd = Environment.CurrentDirectory
            Environment.CurrentDirectory = Dir
            Try
                ' No PdfFileNames, and a folder name relative to the working directory, which the
                ' child inherits from the one set above; only the exit code is checked.
                Assert.Equal(0, Run("Action=Merge", "PdfFilePath=" & Path.Combine(_tmp, "alle.pdf"), "InputDirectory=079_CodexPdfTool"))
            Finally
                ' Restored in Finally because the working directory is process-wide and shared
                ' with other tests.
                Environment.CurrentDirectory = strCwd
            End Try
        End Sub

        <Fact>
        Public Sub AddAttachments_ThenExportAttachments_ByName()
            Dim strPdf = Path.Combine(_tmp, "mit.pdf")
            File.Copy(Path.Combine(Data, "eins.pdf"), strPdf)
            ' Several attachments go in one argument, joined with ';'.
            Assert.Equal(0, Run("Action=AddAttachmentsToPdf", "PdfFilePath=" & strPdf, "AttachmentFilePaths=" & Path.Combine(Data, "bg.jpg") & ";" & Path.Combine(Data, "zwei.pdf")))

            ' ExportAttachments answers with the number of files written: 2 for all, 1 when
            ' filtered by name.
            Assert.Equal(2, Run("Action=ExportAttachments", "PdfFilePath=" & strPdf, "OutputDirectory=" & Path.Combine(_tmp, "alle")))
            ' The name filter matches regardless of case: BG.JPG selects the attachment stored as
            ' bg.jpg, written byte for byte below.
            Assert.Equal(1, Run("Action=ExportAttachments", "PdfFilePath=" & strPdf, "OutputDirectory=" & Path.Combine(_tmp, "eine"), "AttachmentFileNames=BG.JPG"))
            Assert.Equal(File.ReadAllBytes(Path.Combine(Data, "bg.jpg")), File.ReadAllBytes(Path.Combine(_tmp, "eine", "bg.jpg")))
            Assert.Contains("Rechnung 4711", Text(strPdf))
        End Sub

        <Fact>
        Public Sub AddAttachments_UnsupportedFormat_LeavesThePdfUnchanged()
            Dim strPdf = Path.Combine(_tmp, "mit.pdf")
            File.Copy(Path.Combine(Data, "eins.pdf"), strPdf)
            ' One unsupported file in the list fails the whole call, and the byte comparison shows
            ' bg.jpg was not added either.
            Assert.Equal(-1, Run("Action=AddAttachmentsToPdf", "PdfFilePath=" & strPdf, "AttachmentFilePaths=" & Path.Combine(Data, "bg.jpg") & ";" & Path.Combine(Data, "rechnung.xml")))
            Assert.Equal(File.ReadAllBytes(Path.Combine(Data, "eins.pdf")), File.ReadAllBytes(strPdf))
        End Sub

        <Fact>
        Public Sub CreateZugferdPdf_EmbedsTheInvoiceAsFacturX()
            Dim strPdf = Path.Combine(_tmp, "rechnung.pdf")
            File.Copy(Path.Combine(Data, "eins.pdf"), strPdf)
            ' The invoice XML is embedded as factur-x.xml beside bg.jpg, hence two exported
            ' attachments below.
            Assert.Equal(0, Run("Action=CreateZugferdPdf", "PdfFilePath=" & strPdf, "ZugferdXmlFilePath=" & Path.Combine(Data, "rechnung.xml"), "AttachmentFilePaths=" & Path.Combine(Data, "bg.jpg")))

            Assert.Equal(2, Run("Action=ExportAttachments", "PdfFilePath=" & strPdf, "OutputDirectory=" & _tmp))
            Assert.Equal(File.ReadAllText(Path.Combine(Data, "rechnung.xml")), File.ReadAllText(Path.Combine(_tmp, "factur-x.xml")))
            Assert.Contains("Rechnung 4711", Text(strPdf))
        End Sub

        ''' <summary>Adding to a PDF that already holds attachments keeps them: the invoice and bg.jpg stay beside zwei.pdf.</summary>
        <Fact>
        Public Sub AddAttachments_ToAPdfWithAttachments_KeepsThem()
            Dim strPdf = Path.Combine(_tmp, "rechnung.pdf")
            File.Copy(Path.Combine(Data, "eins.pdf"), strPdf)
            Assert.Equal(0, Run("Action=CreateZugferdPdf", "PdfFilePath=" & strPdf, "ZugferdXmlFilePath=" & Path.Combine(Data, "rechnung.xml"), "AttachmentFilePaths=" & Path.Combine(Data, "bg.jpg")))
            ' A second save adding zwei.pdf; the count of 3 below shows the invoice and bg.jpg
            ' were kept.
            Assert.Equal(0, Run("Action=AddAttachmentsToPdf", "PdfFilePath=" & strPdf, "AttachmentFilePaths=" & Path.Combine(Data, "zwei.pdf")))

            Assert.Equal(3, Run("Action=ExportAttachments", "PdfFilePath=" & strPdf, "OutputDirectory=" & _tmp))
            Assert.Equal(File.ReadAllText(Path.Combine(Data, "rechnung.xml")), File.ReadAllText(Path.Combine(_tmp, "factur-x.xml")))
            Assert.Equal(File.ReadAllBytes(Path.Combine(Data, "zwei.pdf")), File.ReadAllBytes(Path.Combine(_tmp, "zwei.pdf")))
            ' The invoice keeps its PDF/A-3 metadata when the file is saved again.
            Assert.DoesNotContain("kein PDF/A-3", Mustang(strPdf))
        End Sub

        ''' <summary>047's check of a ZUGFeRD PDF: the Mustang stand-in, started as 047 starts it; its report.</summary>
        Private Shared Function Mustang(strPdf As String) As String
            Dim strJar = Path.Combine([Shared].SqlServerStandIn.RepoRoot, "stubs", "ERechnungTools", "bin", "ZUGFeRD", "Mustang-CLI-2.15.1.jar")
            ' Only standard output is captured; the exit code is ignored, so callers judge the
            ' result from the report text.
            Dim p = Process.Start(New ProcessStartInfo("java", $"-jar ""{strJar}"" --action validate --source ""{strPdf}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim strReport = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return strReport
        End Function

        ''' <summary>A 2-page PDF and a CII invoice that passes the XML rules: 047's check (the Mustang stand-in, started as 047 starts it)
        ''' finds the invoice related as Alternative and the PDF/A-3 metadata.</summary>
        <Fact>
        Public Sub CreateZugferdPdf_TwoPages_MustangFindsItValid()
            Dim strPdf = Path.Combine(_tmp, "rechnung.pdf")
            ' The two-page input is built by merging the test PDFs first.
            Assert.Equal(0, Run("Action=Merge", "PdfFilePath=" & strPdf, "InputDirectory=" & Data, "PdfFileNames=eins.pdf;zwei.pdf"))
            ' The invoice comes from another test folder of the repository, located through
            ' RepoRoot.
            Dim strInvoice = Path.Combine([Shared].SqlServerStandIn.RepoRoot, "tests", "CS.Tests", "047_CalvarioERechnungKonverter", "xrechnung.xml")
            Assert.Equal(0, Run("Action=CreateZugferdPdf", "PdfFilePath=" & strPdf, "ZugferdXmlFilePath=" & strInvoice, "AttachmentFilePaths=" & Path.Combine(Data, "bg.jpg")))
            Dim strReport = Mustang(strPdf)
            Assert.DoesNotContain("<error>", strReport)
            ' TrimEnd drops trailing newlines, so only the closing summary line and element are
            ' compared.
            Assert.EndsWith("<summary status=""valid""/>" & vbLf & "</validation>", strReport.TrimEnd())
        End Sub

        ''' <summary>ExportText writes one line per printed line, each line's words left to right.</summary>
        <Fact>
        Public Sub ExportText_OneLinePerPrintedLine()
            Dim builder As New UglyToad.PdfPig.Writer.PdfDocumentBuilder()
            Dim font = builder.AddStandard14Font(UglyToad.PdfPig.Fonts.Standard14Fonts.Standard14Font.Helvetica)
            Dim page = builder.AddPage(UglyToad.PdfPig.Content.PageSize.A4)
            ' Text is added out of reading order, bottom line first and "4711" before "Rechnung";
            ' in PDF coordinates y=750 lies above y=730, so the expected first line is "Rechnung
            ' 4711".
            page.AddText("Betrag 1190,00 EUR", 12, New UglyToad.PdfPig.Core.PdfPoint(50, 730), font)
            page.AddText("4711", 12, New UglyToad.PdfPig.Core.PdfPoint(120, 750), font)
            page.AddText("Rechnung", 12, New UglyToad.PdfPig.Core.PdfPoint(50, 750), font)
            Dim strPdf = Path.Combine(_tmp, "zeilen.pdf")
            File.WriteAllBytes(strPdf, builder.Build())

            Assert.Equal({"Rechnung 4711", "Betrag 1190,00 EUR"}, Text(strPdf).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        End Sub

        <Theory>
        <InlineData("XFDF", "<field name=""Kunde"">", "<value>Müller Bau</value>")>
        <InlineData("XML", "<Kunde>Müller Bau</Kunde>", "<Bezahlt>Yes</Bezahlt>")>
        <InlineData("FDF", "/T (Kunde) /V (M", "/T (Bezahlt) /V (Yes)")>
        Public Sub ExportFormFields_InEachFormat(strFormat As String, strField1 As String, strField2 As String)
            ' XmlFileName is used exactly as given, with no extension added, since the file
            ' "felder" is read back.
            Assert.Equal(0, Run("Action=ExportFormFields", "PdfFilePath=" & Path.Combine(Data, "form.pdf"), "OutputDirectory=" & _tmp, "XmlFileName=felder", "FormFieldFormat=" & strFormat))
            ' Read as UTF-8 so "Müller Bau" compares; the FDF row stops at "M", leaving the
            ' encoding of ü in that format unchecked.
            Dim strOut = File.ReadAllText(Path.Combine(_tmp, "felder"), System.Text.Encoding.UTF8)
            Assert.Contains(strField1, strOut)
            Assert.Contains(strField2, strOut)
        End Sub

        <Fact>
        Public Sub SetBackgroundPage_FromPdfAndFromJpg_KeepsThePageText()
            Assert.Equal(0, Run("Action=SetBackgroundPage", "PdfFilePath=" & Path.Combine(Data, "eins.pdf"), "BackgroundFilePath=" & Path.Combine(Data, "zwei.pdf"), "OutputDirectory=" & Path.Combine(_tmp, "pdf")))
            ' With a PDF background its page text follows the page's own text in the export; a JPG
            ' background adds none.
            Assert.Equal("Rechnung 4711 Seite eins Zweites Dokument", Text(Path.Combine(_tmp, "pdf", "Output.pdf")).Trim())
            Assert.Equal(0, Run("Action=SetBackgroundPage", "PdfFilePath=" & Path.Combine(Data, "eins.pdf"), "BackgroundFilePath=" & Path.Combine(Data, "bg.jpg"), "OutputDirectory=" & Path.Combine(_tmp, "jpg")))
            Assert.Equal("Rechnung 4711 Seite eins", Text(Path.Combine(_tmp, "jpg", "Output.pdf")).Trim())
        End Sub

        ''' <summary>No HTML engine can be had here: the stand-in reports it, and the tool answers -1.</summary>
        <Theory>
        <InlineData("Action=ExportHtmlToPdf", "HtmlFilePath={data}/rechnung.xml", "OutputDirectory={tmp}", "PdfFileName=a.pdf")>
        <InlineData("PdfFilePath={data}/eins.pdf", "", "", "")>
        <InlineData("Action=exporttext", "PdfFilePath={data}/eins.pdf", "OutputDirectory={tmp}", "TextFileName=a.txt")>
        <InlineData("Action=ExportText", "PdfFilePath={data}/fehlt.pdf", "OutputDirectory={tmp}", "TextFileName=a.txt")>
        <InlineData("Action=ExportFormFields", "PdfFilePath={data}/form.pdf", "OutputDirectory={tmp}", "FormFieldFormat=xfdf")>
        <InlineData("Action=ExportFormFields", "PdfFilePath={data}/form.pdf", "XmlFileName=a.xml", "FormFieldFormat=xfdf")>
        Public Sub MissingOrWrongArguments_GiveMinus1(ParamArray args As String())
            ' Empty InlineData slots are dropped so rows can pass fewer arguments, and {data} and
            ' {tmp} are filled here because attribute arguments must be constants.
            ' Action=exporttext failing shows this program matches action names with case.
            Assert.Equal(-1, Run(args.Where(Function(a) a <> "").Select(Function(a) a.Replace("{data}", Data).Replace("{tmp}", _tmp)).ToArray()))
        End Sub

    End Class

End Namespace
