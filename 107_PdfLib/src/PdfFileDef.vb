' Describes a PDF's structure as a list of page definitions, each carrying the form field
' definitions placed on that page. ReadPdfFile first builds one entry per page, then attaches
' every AcroForm field to the page of its first widget. Validate checks the collected field names
' and returns German messages, or an empty string when nothing is wrong. MergePdfs is a separate
' shared routine that concatenates several PDFs into one file and carries their forms along.
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.IO

Public Class PdfFileDef

    Public Property Pages As New List(Of PageDef)
    Public Sub New()
        Clear()
    End Sub
    Public Sub Clear()
        Pages.Clear()
    End Sub
    ''' <summary>
    ''' Concatenates the inputs in list order into a new output file. The first input sets the
    ''' output page size and triggers creation of the copier. An empty list creates no document.
    ''' </summary>
    Public Shared Sub MergePdfs(ByVal pInPdfs As List(Of String),
                                ByVal pstrOutPdf As String)
        Dim pdfDoc As Document = Nothing
        Dim readers As New List(Of PdfReader)
        Try

            Dim pdfCpy As PdfCopy = Nothing
            Dim numberOfPages As Integer = 0

            For i = 0 To pInPdfs.Count - 1
                Dim pdfR As New PdfReader(pInPdfs(i))
                readers.Add(pdfR)
                ' Turns named link targets into explicit ones, so links still point to the right
                ' pages after the pages are copied.
                pdfR.ConsolidateNamedDestinations()

                ' get the number of pages of the file
                Dim n As Integer = pdfR.NumberOfPages
                numberOfPages += n

                If i = 0 Then
                    pdfDoc = New Document(pdfR.GetPageSizeWithRotation(1))
                    pdfCpy = New PdfCopy(pdfDoc,
                        New FileStream(pstrOutPdf, FileMode.Create))
                    pdfDoc.Open()
                End If

                Dim page As Integer = 0
                ' iTextSharp numbers pages from 1, so the counter is incremented before use: for n
                ' = 3 it imports pages 1, 2 and 3.
                While (page < n)
                    page += 1
                    If pdfCpy IsNot Nothing Then
                        Dim importedPage As PdfImportedPage = pdfCpy.GetImportedPage(pdfR, page)
                        pdfCpy.AddPage(importedPage)
                    End If
                End While

                ' Form fields are copied only from inputs that actually carry an AcroForm.
                If pdfR.AcroForm IsNot Nothing AndAlso pdfCpy IsNot Nothing Then
                    pdfCpy.CopyAcroForm(pdfR)
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message & " in: PdfFileDef.MergePdfs", ex)
        Finally
            ' Readers stay open until the document is closed, because closing writes the copied
            ' pages. The nested Finally still closes every reader if closing the document throws.
            Try
                If pdfDoc IsNot Nothing Then
                    pdfDoc.Close()
                End If
            Finally
                For Each r As PdfReader In readers
                    r.Close()
                Next
            End Try
        End Try
    End Sub
    Public Sub ReadPdfFile(ByVal pstrPdfFilePath As String)
        Dim pdfR As PdfReader = Nothing
        Try
            pdfR = New PdfReader(pstrPdfFilePath)

            Pages.Clear()
            For i = 0 To pdfR.NumberOfPages - 1
                '.NET: Index beginnt bei 0.
                'iTextSharp: Seiten beginnen bei 1.
                Dim pd As New PageDef
                pd.InitByPdfReader(pdfR, i + 1)
                ' Pages are read without rendering, so the page image is left unset.
                pd.BitmapImage = Nothing
                Pages.Add(pd)
            Next


            Dim fps As New List(Of FormFieldDef)
            For Each ff As String In pdfR.AcroFields.Fields.Keys
                Dim fp As New FormFieldDef
                fp.InitByPdfReader(pdfR, ff)
                fps.Add(fp)
            Next

            'Find page with FormFieldValue
            Dim intPage As Integer
            For Each fp In fps
                'page beginnt bei 1.
                intPage = CInt(pdfR.AcroFields.GetFieldItem(fp.Name).page.Item(0))
                Dim pd = (From o As PageDef In Pages
                          Where o.PageNumber = intPage).FirstOrDefault
                ' Links both ways: the field knows its page, and the page lists the field.
                fp.Page = pd
                pd.FormFieldDefs.Add(fp)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message & " in: PdfFileDef.ReadPdfFile", ex)
        Finally
            If Not IsNothing(pdfR) Then
                pdfR.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Runs three checks over the fields of all pages and appends one message per failed check,
    ''' each ending in a line break. An empty string means every check passed.
    ''' </summary>
    Public Function Validate() As String
        '-doppelte
        '-Namen enthalten keine Leerzeichen, Umlaute und andere Sonderzeichen.
        '-RadioButton-Gruppen:
        '	-sind Namen=Export Values wohlgeformt? Aufsteigend ohne Lücke mit dem Wert 0 beginnend.
        '   -sind Namen eindeutig und wohlgeformt=der Tabstop-Reihenfolge entsprechend
        Dim strValidationMsg As String = ""
        Try
            Dim lor As New List(Of FormFieldDef)
            For Each pdf As PageDef In Pages
                lor.AddRange(pdf.FormFieldDefs)
            Next

            Dim ln = (From o In lor
                      Select o.Name).ToList

            '-----doppelte-------
            Dim ldp As New List(Of String)
            ' Case-insensitive duplicate search: a name is reported when a later field has it too,
            ' and ldp keeps each reported name once. For names A, a, A only "A" is listed, taken
            ' from the first occurrence.
            For i = 0 To ln.Count - 1
                Dim strName As String = lor(i).Name
                If lor.FindIndex(i + 1, Function(ffd As FormFieldDef) String.Equals(ffd.Name, strName, StringComparison.InvariantCultureIgnoreCase)) >= 0 Then
                    If IsNothing((From s In ldp
                                  Where String.Equals(s, strName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault) Then
                        'Dieses Element ist noch nicht in der Liste ldp vorhanden
                        ldp.Add(lor(i).Name)
                    End If
                End If
            Next
            If ldp.Count > 0 Then
                strValidationMsg &= "Folgende Feldnamen kommen mehrfach vor: " & String.Join(", ", ldp) & vbCrLf
            End If

            '-----end of doppelte-------

            '-----Namen sind wohlgeformt-------
            ldp.Clear()

            ' Every character must be an ASCII letter, a digit or an underscore, so spaces,
            ' umlauts and other symbols fail. "Feld_1" passes, while "Feld 1" is listed because of
            ' its space.
            For Each strName As String In ln
                For Each c As Char In strName
                    If c <> "_"c Then
                        If Asc(c) < Asc("A") OrElse Asc(c) > Asc("Z") Then
                            If Asc(c) < Asc("a") OrElse Asc(c) > Asc("z") Then
                                If Asc(c) < Asc("0") OrElse Asc(c) > Asc("9") Then
                                    ldp.Add(strName)
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            If ldp.Count > 0 Then
                strValidationMsg &= "Folgende Feldnamen sind ungültig: " & String.Join(", ", ldp) & vbCrLf
            End If
            '-----end of Namen sind wohlgeformt-------

            '--------RadioButtons--------
            '-sind Namen sind eindeutig und wohlgeformt und der Tabstop-Reihenfolge entsprechend
            ldp.Clear()
            ' For each radio button group, every button name must parse as an integer, and the
            ' sorted numbers must run 0, 1, 2 and so on with no gap.
            For Each ffd In (From o In lor
                             Where o.FieldType = PdfLib.FieldType.RADIO_BUTTON).ToList
                Dim strName As String = ffd.Name
                'Sicherstellen, ob die Namen mit Integer-Zahlen darstellbar sind
                For Each s As String In ffd.RadioButtonNames
                    Dim int As Integer = 0
                    If Not Integer.TryParse(s, int) Then
                        ldp.Add(strName)
                        Exit For
                    End If
                Next
                ' The ordering check runs only when the parse check has not already listed this
                ' group, so CInt never sees a non-numeric name. Names "1", "0", "2" sort to 0, 1,
                ' 2 and pass, while "0", "2" fails at index 1.
                If IsNothing((From s In ldp
                              Where String.Equals(s, strName)).FirstOrDefault) Then

                    'Sicherstellen, ob die Namen der Tabulator-Reihenfolge entsprechen:
                    '-Integer-Liste sortieren
                    Dim l As List(Of Integer) = (From s In ffd.RadioButtonNames
                                                 Select CInt(s)).ToList
                    l.Sort()

                    For i = 0 To l.Count - 1
                        If l(i) <> i Then
                            ldp.Add(strName)
                            Exit For
                        End If
                    Next
                End If
            Next

            If ldp.Count > 0 Then
                strValidationMsg &= "Folgende RadioButton-Gruppen enthalten RadioButtons mit ungültigen Namen: " & String.Join(", ", ldp) & vbCrLf
                strValidationMsg &= "Die RadioButton-Namen müssen Zahlen sein, die der Tabulator-Reihenfolge der RadioButtons entsprechen (""0"", ""1"", etc.)." & vbCrLf
            End If
            '--------end of RadioButtons--------

        Catch ex As Exception
            Throw New Exception(ex.Message & " in: PdfFileDef.Validate", ex)
        End Try
        Return strValidationMsg
    End Function
End Class
