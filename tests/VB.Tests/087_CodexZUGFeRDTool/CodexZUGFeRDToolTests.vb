' Runs the ZUGFeRD command-line program as a mono process against a fresh invoice folder and
' inspects the invoice.xml it writes. The constructor copies rechnung.xml and projektdaten.xml
' from the test data and writes a one-row aufmass.csv, so every test starts from the same folder.
' Run always passes ShowMsgBoxes=0 and InvoiceDir, appends the given arguments as they are and
' maps exit codes above 127 to negative numbers. Documents returns the
' AdditionalReferencedDocument elements of the output in document order, which most assertions
' inspect.
Imports System.Diagnostics
Imports System.IO
Imports System.Xml.Linq
Imports Xunit

Namespace CodexZUGFeRDTool

    ''' <summary>CodexZUGFeRDTool.exe Action=AnhaengeEinfuegen on an invoice folder made for the test (rechnung.xml, projektdaten.xml, aufmass.csv).</summary>
    Public Class CodexZUGFeRDToolTests

        Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(CodexZUGFeRDToolTests).Assembly.Location)
        ''' <summary>
        ''' The output's elements are qualified with this namespace; without it Descendants and
        ''' Element would find nothing.
        ''' </summary>
        Private Shared ReadOnly Ram As XNamespace = "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100"
        ''' <summary>
        ''' xUnit creates one instance per test, so each test gets its own GUID-named folder.
        ''' </summary>
        Private ReadOnly _dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "zt" & Guid.NewGuid().ToString("N"))).FullName

        Public Sub New()
            For Each strFile In {"rechnung.xml", "projektdaten.xml"}
                File.Copy(Path.Combine(Dir, "087_CodexZUGFeRDTool", strFile), Path.Combine(_dir, strFile))
            Next
            ' Semicolon-separated with a decimal comma; its exact bytes are later compared with
            ' the embedded Base64 content.
            File.WriteAllText(Path.Combine(_dir, "aufmass.csv"), "Pos;Menge" & vbCrLf & "1;12,5")
        End Sub

        Private Function Run(ParamArray args As String()) As Integer
            ' Only InvoiceDir is quoted; the rest is joined unquoted, so a theory row can pass
            ' several arguments in one string.
            Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Dir, "CodexZUGFeRDTool.exe") & """ ShowMsgBoxes=0 ""InvoiceDir=" & _dir & """ " & String.Join(" ", args)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Dim p = Process.Start(psi)
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return If(p.ExitCode > 127, p.ExitCode - 256, p.ExitCode)
        End Function

        Private Function Documents() As List(Of XElement)
            Return XDocument.Load(Path.Combine(_dir, "invoice.xml")).Descendants(Ram + "AdditionalReferencedDocument").ToList()
        End Function

        <Fact>
        Public Sub XRechnung_EmbedsTheSupportingDocumentAndReferencesTheOthers()
            ' The action name in lower case is accepted by this program.
            Assert.Equal(0, Run("Action=anhaengeeinfuegen", "Modus=XRECHNUNG", "InvoiceXML=rechnung.xml", "ProjektDatenXML=projektdaten.xml"))

            Dim docs = Documents()
            ' The supporting document from the CSV comes first, then OBJ-77 and LOS-3.
            Assert.Equal({"Aufmass-1", "OBJ-77", "LOS-3"}, docs.Select(Function(d) d.Element(Ram + "IssuerAssignedID").Value))
            Dim bin = docs(0).Element(Ram + "AttachmentBinaryObject")
            Assert.Equal("aufmass.csv", bin.Attribute("filename").Value)
            ' In XRECHNUNG mode the CSV is embedded in full as Base64, under its file name.
            Assert.Equal(File.ReadAllBytes(Path.Combine(_dir, "aufmass.csv")), Convert.FromBase64String(bin.Value))
            Assert.Equal("Aufmaß", docs(0).Element(Ram + "Name").Value)
            Assert.Equal("AUV", docs(1).Element(Ram + "ReferenceTypeCode").Value)
            ' placed before the project, as the CII schema orders the trade agreement
            Assert.Equal("SpecifiedProcuringProject", CType(docs(2).NextNode, XElement).Name.LocalName)
            ' The input invoice is kept unchanged as Kopie_Invoice.xml.
            Assert.Equal(File.ReadAllText(Path.Combine(_dir, "rechnung.xml")), File.ReadAllText(Path.Combine(_dir, "Kopie_Invoice.xml")))
        End Sub

        <Fact>
        Public Sub Zugferd_ReferencesTheSupportingDocumentByNameOnly()
            Assert.Equal(0, Run("Action=AnhaengeEinfuegen", "Modus=ZUGFERD", "InvoiceXML=rechnung.xml", "ProjektDatenXML=projektdaten.xml"))

            Dim docs = Documents()
            ' In ZUGFERD mode the CSV is referenced without content, and the output names the
            ' Factur-X basic profile.
            Assert.Null(docs(0).Element(Ram + "AttachmentBinaryObject"))
            Assert.Contains("factur-x.eu:1p0:basic", File.ReadAllText(Path.Combine(_dir, "invoice.xml")))
        End Sub

        <Theory>
        <InlineData("Action=AnhaengeEinfuegen Modus=XRECHNUNG InvoiceXML=fehlt.xml ProjektDatenXML=projektdaten.xml")>
        <InlineData("Action=AnhaengeEinfuegen Modus=XRECHNUNG InvoiceXML=rechnung.xml ProjektDatenXML=fehlt.xml")>
        <InlineData("Action=Einlesen")>
        <InlineData("Action=Unbekannt")>
        <InlineData("Modus=XRECHNUNG")>
        Public Sub MissingFilesOrWrongAction_GiveMinus1(strArgs As String)
            Assert.Equal(-1, Run(strArgs))
            ' Each row, a missing invoice or project file, another action or no Action at all,
            ' returns -1 and leaves no invoice.xml behind.
            Assert.False(File.Exists(Path.Combine(_dir, "invoice.xml")))
        End Sub

    End Class

End Namespace
