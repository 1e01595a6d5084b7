' Exercises the PDF form library: filling a template from values or from XML, reading the fields
' back, merging filled forms and validating a template's field names. Template builds each form
' with iTextSharp in a temporary folder that belongs to one test, so file names can repeat across
' tests. Each test writes with one PdfFileContent and reads back with another, so the results come
' from the written file and not from memory.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports PdfLib
Imports Xunit

Namespace PdfLibTests

    ''' <summary>PdfLib as 130's reports use it: fill a template from values or XML, read its fields, merge forms, validate a template.</summary>
    Public Class PdfLibTests

        ''' <summary>
        ''' The folder is created on construction, and xUnit constructs the class once per test, so
        ''' each test gets its own folder.
        ''' </summary>
        Private ReadOnly _dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pdflib" & Guid.NewGuid().ToString("N"))).FullName

        ''' <summary>A one-page template: text fields, a combo box and a radio group whose buttons are named by the given export values.</summary>
        Private Function Template(strFile As String, arrTextFields As String(), Optional arrRadioNames As String() = Nothing) As String
            Dim strPath = Path.Combine(_dir, strFile)
            Dim doc As New Document(PageSize.A4)
            Using fs As New FileStream(strPath, FileMode.Create)
                Dim writer = PdfWriter.GetInstance(doc, fs)
                doc.Open()
                doc.Add(New Paragraph("Arbeitsauftrag"))
                Dim y = 700
                For Each strName In arrTextFields
                    ' Text fields are stacked 30 points apart from y = 700 downwards, and the
                    ' combo box takes the next free slot.
                    writer.AddAnnotation(New TextField(writer, New Rectangle(50, y, 300, y + 20), strName).GetTextField())
                    y -= 30
                Next
                ' The display texts offen and erledigt export 0 and 1; the first test replaces
                ' these options.
                Dim combo As New TextField(writer, New Rectangle(50, y, 300, y + 20), "Status") With {.Choices = {"offen", "erledigt"}, .ChoiceExports = {"0", "1"}}
                writer.AddAnnotation(combo.GetComboField())
                If arrRadioNames IsNot Nothing Then
                    Dim group = PdfFormField.CreateRadioButton(writer, True)
                    group.FieldName = "Prioritaet"
                    For i = 0 To arrRadioNames.Length - 1
                        ' The given name becomes the button's on-value, and the buttons sit side
                        ' by side, 30 points apart, on one row.
                        Dim button As New RadioCheckField(writer, New Rectangle(50 + i * 30, 300, 70 + i * 30, 320), Nothing, arrRadioNames(i))
                        group.AddKid(button.RadioField)
                    Next
                    writer.AddAnnotation(group)
                End If
                ' The document is closed inside the Using block, so the PDF is complete before the
                ' stream is released.
                doc.Close()
            End Using
            Return strPath
        End Function

        <Fact>
        Public Sub FillFromValues_ThenReadTheFieldsBack()
            Dim strTemplate = Template("vorlage.pdf", {"Kunde", "Bauvorhaben"})
            Dim content As New PdfFileContent()
            content.AddFormFieldValue("Kunde", "Müller Bau")
            ' Field names are matched without regard to case, and the later value wins, so Kunde
            ' ends up holding the second value.
            content.AddFormFieldValue("KUNDE", "Meier Bau")
            ' The added options replace the template's two options, as the option list read back
            ' shows.
            content.AddFormFieldOption("Status", "in Arbeit", "2")
            content.AddFormFieldOption("Status", "fertig", "3")
            content.AddFormFieldValue("Status", "3")
            content.WritePdfFile(strTemplate, Path.Combine(_dir, "auftrag.pdf"), False)

            Dim read As New PdfFileContent()
            read.ReadPdfFile(Path.Combine(_dir, "auftrag.pdf"))
            Assert.Equal("Meier Bau", read.GetFormField("Kunde").Value)
            Assert.Equal("", read.GetFormField("Bauvorhaben").Value)
            Assert.Equal("3", read.GetFormField("Status").Value)
            ' The lookup is in lower case, which shows that reading also ignores case.
            Assert.Equal({"2:in Arbeit", "3:fertig"}, read.GetFormField("status").ListOptions.Select(Function(o) o.ExportOption & ":" & o.DisplayOption))
        End Sub

        <Fact>
        Public Sub FillFromXml_OverTheTemplateItself_ThenFlattened()
            Dim strTemplate = Template("vorlage.pdf", {"Kunde"})
            Dim source As New PdfFileContent()
            source.AddFormFieldValue("Kunde", "Schulz & Söhne")
            Dim content As New PdfFileContent()
            content.ReadXmlText(source.WriteXmlText())
            ' Source and target are the same path here, and the value is read back from the
            ' overwritten template.
            content.WritePdfFile(strTemplate, strTemplate, False)

            Dim read As New PdfFileContent()
            read.ReadPdfFile(strTemplate)
            Assert.Equal("Schulz & Söhne", read.GetFormField("Kunde").Value)

            ' flattened: the value becomes page content, no field is left
            content.WritePdfFile(strTemplate, Path.Combine(_dir, "flach.pdf"), True)
            read.ReadPdfFile(Path.Combine(_dir, "flach.pdf"))
            Assert.Empty(read.FormFields)
        End Sub

        <Fact>
        Public Sub MergePdfs_KeepsThePagesAndTheFieldsOfBothForms()
            Dim strA = Path.Combine(_dir, "a.pdf")
            Dim strB = Path.Combine(_dir, "b.pdf")
            Dim fill As New PdfFileContent()
            fill.AddFormFieldValue("Kunde", "Müller Bau")
            fill.WritePdfFile(Template("t1.pdf", {"Kunde"}), strA, False)
            ' Clear empties the stored values, so the second form receives only Monteur.
            fill.Clear()
            fill.AddFormFieldValue("Monteur", "Schmidt")
            fill.WritePdfFile(Template("t2.pdf", {"Monteur"}), strB, False)

            PdfFileDef.MergePdfs(New List(Of String) From {strA, strB}, Path.Combine(_dir, "gesamt.pdf"))

            Dim def As New PdfFileDef()
            def.ReadPdfFile(Path.Combine(_dir, "gesamt.pdf"))
            ' There is one page per input file, and the first page keeps the Kunde field
            ' definition.
            Assert.Equal(2, def.Pages.Count)
            Assert.Contains("Kunde", def.Pages(0).FormFieldDefs.Select(Function(f) f.Name))
            Dim read As New PdfFileContent()
            read.ReadPdfFile(Path.Combine(_dir, "gesamt.pdf"))
            Assert.Equal("Müller Bau", read.GetFormField("Kunde").Value)
            Assert.Equal("Schmidt", read.GetFormField("Monteur").Value)
        End Sub

        <Fact>
        Public Sub Validate_ReportsDuplicateAndInvalidNamesAndRadioGroups()
            Dim def As New PdfFileDef()
            ' Kunde_1 and radio buttons named 1, 0 and 2 are all accepted, so Validate returns an
            ' empty text.
            def.ReadPdfFile(Template("gut.pdf", {"Kunde_1"}, {"1", "0", "2"}))
            Assert.Equal(FieldType.RADIO_BUTTON, def.Pages(0).FormFieldDefs.First(Function(f) f.Name = "Prioritaet").FieldType)
            Assert.Equal("", def.Validate())

            ' def is reused, and the fields from this second read are the ones checked below.
            def.ReadPdfFile(Template("schlecht.pdf", {"Straße", "Kunde 2"}, {"0", "2"}))
            ' The added field status clashes with the combo box Status regardless of case, and the
            ' message uses the template's spelling.
            def.Pages(0).FormFieldDefs.Add(New FormFieldDef With {.Name = "status"})
            Dim strMsg = def.Validate()
            Assert.Contains("mehrfach vor: Status", strMsg)
            ' A name containing ß and a name containing a space are both rejected.
            Assert.Contains("ungültig: Straße, Kunde 2", strMsg)
            ' With buttons named only 0 and 2, the radio group Prioritaet is reported, unlike the
            ' group with 1, 0 and 2 above.
            Assert.Contains("ungültigen Namen: Prioritaet", strMsg)
        End Sub

        <Fact>
        Public Sub ReadPdfFile_MissingFile_NamesTheMethod()
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Call New PdfFileContent().ReadPdfFile(Path.Combine(_dir, "fehlt.pdf")))
            ' The message ends with the class and method in which the read failed.
            Assert.EndsWith("in: PdfFileContent.ReadPdfFile", ex.Message)
        End Sub

    End Class

End Namespace
