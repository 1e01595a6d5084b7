' Keeps the values and list options of a PDF's form fields in an in-memory list, keyed by field
' name without regard to case. The list can be filled from an existing PDF's AcroForm fields, from
' XML produced by WriteXmlText, or field by field through AddFormFieldValue and
' AddFormFieldOption. Both Read methods clear the list first. WritePdfFile then stamps every held
' field onto a template PDF and can flatten the form, so the usual order is read or build, adjust,
' then write. Each public method except Clear and GetFormField rethrows errors wrapped, with a
' method name appended to the message.
Imports System.Xml
Imports System.Text
Imports iTextSharp.text.pdf

Public Class PdfFileContent

    ''' <summary>
    ''' Field entries in insertion order. Lookups below take the first entry whose name matches
    ''' ignoring case, so a later entry with the same name is never found by name.
    ''' </summary>
    Public Property FormFields As New List(Of FormFieldContent)
    Public Sub New()
        Clear()
    End Sub
    Public Sub AddFormFieldValue(ByVal pstrName As String,
                                 ByVal pstrValue As String)
        Try
            ' Upsert: a field with the same name, ignoring case, gets its value replaced.
            ' Otherwise a new entry is appended, so repeated calls for one name never add a second
            ' entry.
            Dim ffc = (From o In FormFields
                       Where String.Equals(o.Name, pstrName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
            If IsNothing(ffc) Then
                ffc = New FormFieldContent
                ffc.Name = pstrName
                FormFields.Add(ffc)
            End If
            ffc.Value = pstrValue
        Catch ex As Exception
            Throw New Exception(ex.Message & " in: PdfFileContent.AddFormFieldValue", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Upserts at two levels: the field is found or created by name, then its list option is found
    ''' or created by export value, ignoring case both times. Only the display text is overwritten
    ''' on a match, so adding export "1" with display "Yes" and then with "Ja" leaves one option
    ''' showing "Ja".
    ''' </summary>
    Public Sub AddFormFieldOption(ByVal pstrName As String,
                                  ByVal pstrDisplayOption As String,
                                  ByVal pstrExportOption As String)
        Try
            Dim ffc = (From o In FormFields
                       Where String.Equals(o.Name, pstrName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
            If IsNothing(ffc) Then
                ffc = New FormFieldContent
                ffc.Name = pstrName
                FormFields.Add(ffc)
            End If
            Dim lo = (From o In ffc.ListOptions
                      Where String.Equals(o.ExportOption, pstrExportOption, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
            If IsNothing(lo) Then
                lo = New ListOption
                lo.ExportOption = pstrExportOption
                ffc.ListOptions.Add(lo)
            End If
            lo.DisplayOption = pstrDisplayOption
        Catch ex As Exception
            Throw New Exception(ex.Message & " in: PdfFileContent.AddFormFieldValue", ex)
        End Try
    End Sub
    Public Sub Clear()
        FormFields.Clear()
    End Sub
    ''' <summary>
    ''' Returns Nothing when no field name matches, ignoring case.
    ''' </summary>
    Public Function GetFormField(ByVal pstrName As String) As FormFieldContent
        Dim ffc = (From o In FormFields
                   Where String.Equals(o.Name, pstrName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
        Return ffc
    End Function
    ''' <summary>
    ''' Replaces the list with one entry per AcroForm field of the given PDF, each initialised from
    ''' the open reader. The reader is closed in Finally even when a field fails.
    ''' </summary>
    Public Sub ReadPdfFile(ByVal pstrPdfFilePath As String)
        Dim pdfR As PdfReader = Nothing
        Try
            Clear()

            pdfR = New PdfReader(pstrPdfFilePath)

            For Each ff As String In pdfR.AcroFields.Fields.Keys
                Dim ffc As New FormFieldContent
                ffc.InitByPdfReader(pdfR, ff)
                FormFields.Add(ffc)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message & " in: PdfFileContent.ReadPdfFile", ex)
        Finally
            If Not IsNothing(pdfR) Then
                pdfR.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Parses XML shaped like WriteXmlText output. The root element's own name is not checked,
    ''' child element names match ignoring case, and unknown elements are skipped. Every child of
    ''' the root becomes a field, even one without a Name element.
    ''' </summary>
    Public Sub ReadXmlText(ByVal pstrXmlText As String)
        Try
            Clear()
            Dim xdoc As New XmlDocument
            xdoc.LoadXml(pstrXmlText)
            For Each xNodeFormFieldContent As XmlNode In xdoc.DocumentElement.ChildNodes
                Dim ffc As New FormFieldContent
                For Each xNodeFieldType As XmlNode In xNodeFormFieldContent.ChildNodes
                    Select Case xNodeFieldType.Name.ToLower
                        Case "name"
                            ffc.Name = xNodeFieldType.InnerText
                        Case "value"
                            ffc.Value = xNodeFieldType.InnerText
                        ' Each ListOption element is appended as it stands, so unlike
                        ' AddFormFieldOption, repeated export values stay as separate options.
                        Case "listoption"
                            Dim lo As New ListOption
                            For Each xNodeListOption As XmlNode In xNodeFieldType.ChildNodes
                                Select Case xNodeListOption.Name.ToLower
                                    Case "displayoption"
                                        lo.DisplayOption = xNodeListOption.InnerText
                                    Case "exportoption"
                                        lo.ExportOption = xNodeListOption.InnerText
                                End Select
                            Next
                            ffc.ListOptions.Add(lo)
                    End Select
                Next
                FormFields.Add(ffc)
            Next

        Catch ex As Exception
            Throw New Exception(ex.Message & " in: PdfFileContent.ReadXmlText", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the template's fields with the held values and list options and writes the result to
    ''' the new path, optionally flattening the form so fields become fixed page content.
    ''' </summary>
    Public Sub WritePdfFile(ByVal pstrTemplatePDFFilePath As String,
                            ByVal pstrNewPDFFilePath As String,
                            ByVal pbolFormFlattening As Boolean)

        Dim pdfR As iTextSharp.text.pdf.PdfReader = Nothing
        Dim pdfSt As iTextSharp.text.pdf.PdfStamper = Nothing
        Dim fsTarget As System.IO.FileStream = Nothing
        Try
            '---------Create template directory in TEMP if not exists---------
            Dim strTemplateDirFullPath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, "PdfLib")
            ' CreateDirectory does nothing when the folder already exists.
            System.IO.Directory.CreateDirectory(strTemplateDirFullPath)
            '---------Remove old files from template directory---------
            Dim strErrMsg As String = ""
            'Old files will be removed, error will be ignored.
            PdfLibHelper.DeleteObsoleteFilesInDir(strTemplateDirFullPath, New TimeSpan(1, 0, 0, 0), "*.*", strErrMsg)

            '-------If output file is the template file, write to template dir--
            Dim strTargetPDFPathTemp As String = pstrNewPDFFilePath
            ' The template is still being read while the output is written, so when both paths are
            ' equal as strings (ignoring case) the stamp goes to a unique file in the temp folder
            ' and is copied over the template afterwards.
            If String.Equals(strTargetPDFPathTemp, pstrTemplatePDFFilePath, StringComparison.InvariantCultureIgnoreCase) Then
                'Template file and output file are using the same name
                strTargetPDFPathTemp = System.IO.Path.Combine(strTemplateDirFullPath, System.IO.Path.GetFileName(strTargetPDFPathTemp))
                strTargetPDFPathTemp = PdfLibHelper.CreateUniqueFilePath(strTargetPDFPathTemp)
            End If

            ' Any file already at the write target has its read-only flag cleared and is deleted,
            ' so the Append mode below starts from an empty file.
            If System.IO.File.Exists(strTargetPDFPathTemp) Then
                PdfLibHelper.RemoveReadOnlyFlagFromFile(strTargetPDFPathTemp)
                System.IO.File.Delete(strTargetPDFPathTemp)
            End If

            'To avoid error, open pdfR and pdfSt in separate lines
            pdfR = New iTextSharp.text.pdf.PdfReader(pstrTemplatePDFFilePath)
            fsTarget = New System.IO.FileStream(strTargetPDFPathTemp, IO.FileMode.Append)
            pdfSt = New iTextSharp.text.pdf.PdfStamper(pdfR, fsTarget)


            ' Export and display arrays are built from the same option list, so index n in one
            ' pairs with index n in the other. Options are set before the value, and a field
            ' without options passes two empty arrays.
            For Each ffc As FormFieldContent In Me.FormFields

                '----Abschnitt für Listboxen----
                Dim strExportOptions = (From lo As ListOption In ffc.ListOptions
                                        Select lo.ExportOption).ToArray
                Dim strDisplayOptions = (From lo As ListOption In ffc.ListOptions
                                         Select lo.DisplayOption).ToArray
                pdfSt.AcroFields.SetListOption(ffc.Name, strExportOptions, strDisplayOptions)
                '----end of Abschnitt für Listboxen----

                pdfSt.AcroFields.SetField(ffc.Name, ffc.Value)

            Next

            ' Must be set before the stamper is closed, because closing is what writes the output.
            pdfSt.FormFlattening = pbolFormFlattening

            ' Reader and stamper are set to Nothing after closing, so the Finally block does not
            ' close them again and only releases what an exception left open.
            pdfR.Close()
            pdfR = Nothing

            pdfSt.Close()
            pdfSt = Nothing

            ' True only in the temp-folder case above. The finished file overwrites the requested
            ' path after that file's read-only flag is cleared, and the temp copy is then removed.
            If Not String.Equals(strTargetPDFPathTemp, pstrNewPDFFilePath, StringComparison.InvariantCultureIgnoreCase) Then
                'Copy from temp location to desired location
                PdfLibHelper.RemoveReadOnlyFlagFromFile(pstrNewPDFFilePath)
                System.IO.File.Copy(strTargetPDFPathTemp, pstrNewPDFFilePath, True)
                System.IO.File.Delete(strTargetPDFPathTemp)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message & " in: PdfFileContent.WritePdfFile", ex)
        Finally
            'Garantieren, dass die offenen Handles freigegeben werden:
            If Not IsNothing(pdfR) Then
                pdfR.Close()
            End If
            If Not IsNothing(pdfSt) Then
                pdfSt.Close()
            End If
            If Not IsNothing(fsTarget) Then
                fsTarget.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Serialises every field to an indented XML string with Name, Value and nested ListOption
    ''' elements, the layout ReadXmlText reads back. Text goes through XmlWriter, so markup
    ''' characters in names or values are escaped.
    ''' </summary>
    Public Function WriteXmlText() As String
        Dim strXmlText As String = ""
        Try
            Dim xmlWriterSettings As New XmlWriterSettings
            xmlWriterSettings.Indent = True

            Dim xmlStringBuilder As New StringBuilder
            Using xmlWriter As XmlWriter = XmlWriter.Create(xmlStringBuilder, xmlWriterSettings)
                xmlWriter.WriteStartDocument()
                xmlWriter.WriteStartElement("PdfFileContent")
                For Each ffc As FormFieldContent In FormFields
                    xmlWriter.WriteStartElement("FormFieldContent")
                    xmlWriter.WriteElementString("Name", ffc.Name)
                    xmlWriter.WriteElementString("Value", ffc.Value)
                    For Each lo As ListOption In ffc.ListOptions
                        xmlWriter.WriteStartElement("ListOption")
                        xmlWriter.WriteElementString("DisplayOption", lo.DisplayOption)
                        xmlWriter.WriteElementString("ExportOption", lo.ExportOption)
                        xmlWriter.WriteEndElement()
                    Next
                    xmlWriter.WriteEndElement()
                Next
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndDocument()
            End Using
            strXmlText = xmlStringBuilder.ToString()
        Catch ex As Exception
            Throw New Exception(ex.Message & " in: PdfFileContent.WriteXmlText", ex)
        End Try
        Return strXmlText
    End Function
End Class
