' Reads an XML file of items and attachments into a list of AusschreibenPosition objects.
' ReadPositionen loads the document once. ReadAttachments collects every Attachment element in the
' namespace bound to the "Brineria" prefix. ReadItems builds one raw item per element whose local
' name is "Item" and links its attachment references to that shared list by Id, and
' CreatePosFromItem maps each raw item to a position. Attachments must be read before items,
' because an item keeps only references found in that list, and picture paths are resolved against
' the XML file's directory.
Imports Dravitia.TextConverter.Html

Namespace Utils
Public Class AdeBrineriaGaebXmlReader

    ''' <summary>
    ''' Text fields are copied unchanged, while quantity and price are parsed with the invariant
    ''' culture, so "12.5" gives 12.5 on any machine locale; when parsing fails, TryParse writes 0
    ''' into Menge or Preis.
    ''' </summary>
    Private Shared Function CreatePosFromItem(pItem As AdeBrineriaGaebXmlItem, ByVal pstrAdeBrineriaGaebXmlFile As String) As DataClasses.AusschreibenPosition
        Dim position = New DataClasses.AusschreibenPosition()
        position.ArtikelNr = pItem.ArtNo
        position.Einheit = pItem.QU
        position.Kurztext = pItem.TextOutlTxt
        position.Langtext = pItem.DetailTxt
        Double.TryParse(pItem.Qty, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, position.Menge)
        Double.TryParse(pItem.IT, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, position.Preis)

        ' Only the first attachment with a non-empty Uri supplies catalog data; without one, both
        ' regexes run on "" and the failed match yields empty strings.
        Dim attachment = pItem.Attachments.FirstOrDefault(Function(a) Not String.IsNullOrEmpty(a.Uri))
        ' A Uri such as "/catalog/ABC/catalogItem/42" gives Katalog "ABC" and CatalogItem "42":
        ' each capture stops at the next slash, and "/catalog/" does not match "/catalogItem/".
        position.Katalog = Text.RegularExpressions.Regex.Match(If(attachment?.Uri, ""), "/catalog/([^/]*)")?.Groups(1).Value
        position.CatalogItem = Text.RegularExpressions.Regex.Match(If(attachment?.Uri, ""), "/catalogItem/([^/]*)")?.Groups(1).Value
        ' Without an article number, the catalog name stands in as ArtikelNr.
        If String.IsNullOrEmpty(position.ArtikelNr) Then
            position.ArtikelNr = position.Katalog
        End If
        ' Only attachments whose AdePicture is exactly "Yes", compared case-sensitively, become
        ' pictures.
        Dim plisPictures = pItem.Attachments.Where(Function(a) String.Equals(a.AdePicture, "Yes")).ToList()
        position.Bilder = plisPictures.Select(
            Function(a, i) (New DataClasses.AusschreibenBild With {.BildNr = i + 1, .DateiEndung = GetAttachmentFileExtension(a), .DateiPfad = $"{IO.Path.GetDirectoryName(pstrAdeBrineriaGaebXmlFile)}\{a.Source?.Replace("package:///", "")}".Replace("/", "\")})).ToList()

        Return position
    End Function

    ''' <summary>
    ''' Precedence is Format as given, then the Filename suffix from the last dot ("x.tar.gz" gives
    ''' ".gz"), then the MimeType subtype with a dot added ("image/png" gives ".png"), otherwise "".
    ''' </summary>
    Private Shared Function GetAttachmentFileExtension(pAttachment As AdeBrineriaGaebXmlAttachment) As String
        If Not String.IsNullOrEmpty(pAttachment.Format) Then
            Return pAttachment.Format
        ElseIf Not String.IsNullOrEmpty(pAttachment.Filename) AndAlso pAttachment.Filename.Contains(".") Then
            Return pAttachment.Filename.Substring(pAttachment.Filename.LastIndexOf("."))
        ElseIf Not String.IsNullOrEmpty(pAttachment.MimeType) AndAlso pAttachment.MimeType.Contains("/") Then
            Return $".{pAttachment.MimeType.Substring(pAttachment.MimeType.LastIndexOf("/") + 1)}"
        End If
        Return ""
    End Function

    Private Shared Function ReadAttachments(pDoc As XDocument) As List(Of AdeBrineriaGaebXmlAttachment)
        Dim plisAttachments As New List(Of AdeBrineriaGaebXmlAttachment)()
        ' If the root does not declare the "Brineria" prefix, no attachments are read and the list
        ' stays empty.
        Dim ns As XNamespace = pDoc.Root.GetNamespaceOfPrefix("Brineria")
        Dim plisAttachmentElems As IEnumerable(Of XElement)
        If Not IsNothing(ns) Then
            plisAttachmentElems = pDoc.Descendants(ns + "Attachment")
            For Each attachmentElem In plisAttachmentElems
                Dim attachment As New AdeBrineriaGaebXmlAttachment()
                ' Absent attributes convert to Nothing.
                attachment.Id = attachmentElem.Attribute("Id")
                attachment.AdePicture = attachmentElem.Attribute("AdePicture")
                attachment.Filename = attachmentElem.Attribute("Filename")
                attachment.Name = attachmentElem.Attribute("Name")
                attachment.Source = attachmentElem.Attribute("Source")
                attachment.Uri = attachmentElem.Attribute("Uri")
                attachment.Format = attachmentElem.Attribute("Format")
                attachment.MimeType = attachmentElem.Attribute("MimeType")
                plisAttachments.Add(attachment)
            Next
        End If

        Return plisAttachments
    End Function

    Private Shared Function ReadItems(pDoc As XDocument, plisAttachments As List(Of AdeBrineriaGaebXmlAttachment)) As List(Of AdeBrineriaGaebXmlItem)
        ' Items match by local name in any namespace, and nested Item elements are returned as
        ' separate items as well.
        Dim plisItemElems = pDoc.Descendants().Where(Function(elem) elem.Name.LocalName = "Item")
        Dim plisItems As New List(Of AdeBrineriaGaebXmlItem)()
        For Each itemElem In plisItemElems
            Dim item = New AdeBrineriaGaebXmlItem()
            item.ID = itemElem.Attribute("ID")
            ' Each field takes the text of the first matching descendant at any depth, so a parent
            ' item can pick up a nested item's value; a missing element leaves the field Nothing.
            item.QU = itemElem.Descendants().FirstOrDefault(Function(elem) elem.Name.LocalName = "QU")
            item.IT = itemElem.Descendants().FirstOrDefault(Function(elem) elem.Name.LocalName = "IT")
            item.Qty = itemElem.Descendants().FirstOrDefault(Function(elem) elem.Name.LocalName = "Qty")
            item.ArtNo = itemElem.Descendants().FirstOrDefault(Function(elem) elem.Name.LocalName = "ArtNo")
            Dim elemDetailTxt = itemElem.Descendants().FirstOrDefault(Function(elem) elem.Name.LocalName = "DetailTxt")
            If Not IsNothing(elemDetailTxt) Then
                Try
                    ' The whole element, tags included, goes to the HTML converter; if it throws,
                    ' the element's plain text value is kept instead.
                    item.DetailTxt = HtmlToText.ConvertHtmlToPlaintext(elemDetailTxt.ToString(), True)
                Catch ex As Exception
                    item.DetailTxt = elemDetailTxt
                End Try
            End If

            Dim elemTextOutlTxt = itemElem.Descendants().FirstOrDefault(Function(elem) elem.Name.LocalName = "TextOutlTxt")
            If Not IsNothing(elemTextOutlTxt) Then
                Try
                    item.TextOutlTxt = HtmlToText.ConvertHtmlToPlaintext(elemTextOutlTxt.ToString(), True)
                Catch ex As Exception
                    item.TextOutlTxt = elemTextOutlTxt
                End Try
            End If
            item.Attachments = New List(Of AdeBrineriaGaebXmlAttachment)()
            ' References are resolved against the shared list by ordinal Id comparison, and the
            ' first match wins. Unknown Ids are skipped, and one attachment object may end up in
            ' several items.
            Dim ns As XNamespace = pDoc.Root.GetNamespaceOfPrefix("Brineria")
            If Not IsNothing(ns) Then
                Dim plisAttachmentRefsElem = itemElem.Descendants(ns + "AttachmentReference")
                For Each attachmentRefElem In plisAttachmentRefsElem
                    Dim attachmentRef As New AdeBrineriaGaebXmlAttachment()
                    attachmentRef.Id = attachmentRefElem.Attribute("Id")
                    Dim foundAttachment = plisAttachments.FirstOrDefault(Function(a) String.Equals(a.Id, attachmentRef.Id))
                    If Not IsNothing(foundAttachment) Then
                        item.Attachments.Add(foundAttachment)
                    End If
                Next
            End If

            plisItems.Add(item)
        Next
        Return plisItems
    End Function

    Public Shared Function ReadPositionen(ByVal pstrAdeBrineriaGaebXmlFile As String) As List(Of DataClasses.AusschreibenPosition)
        If String.IsNullOrEmpty(pstrAdeBrineriaGaebXmlFile) Then
            Throw New ArgumentException($"""{NameOf(pstrAdeBrineriaGaebXmlFile)}"" kann nicht NULL oder leer sein.", NameOf(pstrAdeBrineriaGaebXmlFile))
        End If
        ' A missing or malformed file makes Load throw, and the exception reaches the caller.
        Dim pDoc As XDocument = XDocument.Load(pstrAdeBrineriaGaebXmlFile)
        Dim plisAttachments = ReadAttachments(pDoc)
        Dim plisItems = ReadItems(pDoc, plisAttachments)

        ' One position per raw item, in document order.
        Return plisItems.Select(Function(item) CreatePosFromItem(item, pstrAdeBrineriaGaebXmlFile)).ToList()
    End Function

    ''' <summary>
    ''' Holds the item's raw strings as read from the XML, before any parsing.
    ''' </summary>
    Private Class AdeBrineriaGaebXmlItem
        Public Property ArtNo As String
        Public Property Attachments As List(Of AdeBrineriaGaebXmlAttachment)
        Public Property DetailTxt As String
        Public Property ID As String
        Public Property IT As String
        Public Property Qty As String
        Public Property QU As String
        Public Property TextOutlTxt As String
    End Class

    ''' <summary>
    ''' Holds one attachment's attribute values as strings, Nothing where the attribute is absent.
    ''' </summary>
    Private Class AdeBrineriaGaebXmlAttachment
        Public Property AdePicture As String
        Public Property Filename As String
        Public Property Format As String
        Public Property Id As String
        Public Property MimeType As String
        Public Property Name As String
        Public Property Source As String
        Public Property Uri As String
    End Class
End Class
End Namespace
