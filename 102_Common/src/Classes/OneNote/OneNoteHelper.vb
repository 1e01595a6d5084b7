' Builds and reads the XML fragments exchanged with the OneNote COM interface. The Create
' functions concatenate Page, Image and Outline markup as strings, while the Get functions parse
' hierarchy or page XML with LINQ to XML and pull out IDs, paths, titles, dates, pages and the
' selected object's rectangle. Every member is Shared, and the Create functions all read the
' shared XMLSchema setting through XMLNameSpaceString, so changing that setting alters the
' namespace of every fragment built afterwards by any caller. ErrorMessage turns a COM error code
' into readable text. Each public function rethrows any failure as a new Exception whose message
' names the function and whose inner exception is the original.
Imports System.Globalization
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging


Namespace Classes.OneNote
    Public Class OneNoteHelper

        ''' <summary>
        ''' Shared backing field for XMLSchema; it starts at xs2013, so the 2013 namespace is used
        ''' until a caller sets another schema.
        ''' </summary>
        Private Shared _XMLSchema As Microsoft.Office.Interop.OneNote.XMLSchema = Microsoft.Office.Interop.OneNote.XMLSchema.xs2013

        Private Shared ReadOnly Property XMLNameSpaceString As String
            Get
                ' The URI is composed from XMLSchemaYear on every read, so it always matches the
                ' current XMLSchema value; with the default schema the year segment is 2013.
                Dim strXML As String = "http://schemas.microsoft.com/office/onenote/" & XMLSchemaYear & "/onenote"
                Return strXML
            End Get
        End Property
        ''' <summary>
        ''' The schema version only affects the namespace written by the Create functions. The
        ''' parsing functions match elements by local name or read unqualified attributes, so they
        ''' work the same whatever this is set to.
        ''' </summary>
        Public Shared Property XMLSchema As Microsoft.Office.Interop.OneNote.XMLSchema
            Get
                Return _XMLSchema
            End Get
            Set(ByVal value As Microsoft.Office.Interop.OneNote.XMLSchema)
                _XMLSchema = value
            End Set
        End Property

        Private Shared ReadOnly Property XMLSchemaYear As String
            Get
                Dim strValue As String
                ' Maps the enum to the year used in the namespace URI; any value other than the
                ' 2007 and 2010 members falls back to 2013, the same as the default.
                Select Case _XMLSchema
                    Case Microsoft.Office.Interop.OneNote.XMLSchema.xs2007
                        strValue = "2007"
                    Case Microsoft.Office.Interop.OneNote.XMLSchema.xs2010
                        strValue = "2010"
                    Case Microsoft.Office.Interop.OneNote.XMLSchema.xs2013
                        strValue = "2013"
                    Case Else
                        strValue = "2013"
                End Select
                Return strValue
            End Get
        End Property

#Region "Methods"
        ''' <summary>
        ''' Returns an Image element with the picture embedded as Base64 PNG data and positioned at
        ''' the given coordinates; the image is re-encoded as PNG whatever its source format, which
        ''' matches the fixed format attribute.
        ''' </summary>
        Public Shared Function CreateImageXML(ByVal pimgImage As Image, ByVal pbolSelected As Boolean, ByVal pintXPos As Integer, ByVal pintYPos As Integer, Optional ByVal pintWidth As Integer = 0, Optional ByVal pintHeight As Integer = 0) As String
            Dim strImageXML As String = ""

            Try
                strImageXML = "<one:Image xmlns:one=""" & XMLNameSpaceString & """ format=""png"""
                If pbolSelected = True Then strImageXML &= " selected=""all"""
                strImageXML &= ">" & vbCrLf
                strImageXML &= "  <one:Position x=""" & pintXPos.ToString & """ y=""" & pintYPos.ToString & """ />" & vbCrLf
                ' A Size element is written only when both width and height are positive. With the
                ' defaults of 0, or if either value is 0 or negative, the element is omitted; for
                ' example, width 200 with height 0 yields no Size at all.
                If pintWidth > 0 And pintHeight > 0 Then strImageXML &= "  <one:Size width=""" & pintWidth.ToString & """ height=""" & pintHeight.ToString & """ />" & vbCrLf
                strImageXML &= "  <one:Data>"

                Dim memStream As New MemoryStream
                ' The image is encoded into memory so its bytes can be inlined; a null image or
                ' one that cannot be saved as PNG lands in the Catch below.
                pimgImage.Save(memStream, ImageFormat.Png)
                ' Base64 text holds only letters, digits, plus, slash and equals, so it needs no
                ' XML escaping inside the Data element.
                strImageXML = strImageXML & Convert.ToBase64String(memStream.ToArray())
                strImageXML &= "  </one:Data>" & vbCrLf
                strImageXML &= "</one:Image>" & vbCrLf


            Catch ex As Exception
                ' Wrapping keeps the original exception as InnerException while prefixing the
                ' message with the function name; every public function here uses the same
                ' pattern.
                Throw New Exception("Fehler in OneNoteHelper.CreateImageXML: " & vbCrLf & ex.Message, ex)
            End Try

            Return strImageXML
        End Function
        ''' <summary>
        ''' Returns a self-closing Page element carrying the given ID and, when supplied, the
        ''' creation and last-modified times; a date that is omitted leaves its attribute out
        ''' entirely.
        ''' </summary>
        Public Shared Function CreatePageXML(ByVal pstrPageId As String, Optional ByVal pdatCreationDate As Nullable(Of DateTime) = Nothing, Optional ByVal pdatModificationDate As Nullable(Of DateTime) = Nothing) As String
            Dim strPageXML As String = ""

            Try
                strPageXML = "<one:Page xmlns:one=""" & XMLNameSpaceString & """ ID=""" & pstrPageId & """"
                ' The value is converted to UTC and written in the sortable pattern
                ' yyyy-MM-ddTHH:mm:ss followed by a literal .000Z, so any milliseconds are
                ' dropped. A value of Unspecified kind is treated as local time by
                ' ToUniversalTime.
                If pdatCreationDate.HasValue Then strPageXML &= " dateTime=""" & pdatCreationDate.Value.ToUniversalTime.ToString("s") & ".000Z"""
                If pdatModificationDate.HasValue Then strPageXML &= " lastModifiedTime=""" & pdatModificationDate.Value.ToUniversalTime.ToString("s") & ".000Z"""
                strPageXML &= " /> " & vbCrLf

            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.CreatePageXML: " & vbCrLf & ex.Message, ex)
            End Try

            Return strPageXML
        End Function
        ''' <summary>
        ''' Returns an Outline element holding one paragraph element per line of the input text; it
        ''' is positioned like CreateImageXML and follows the same optional Size rule.
        ''' </summary>
        Public Shared Function CreateTextXML(ByVal pstrText As String, ByVal pbolSelected As Boolean, ByVal pintXPos As Integer, ByVal pintYPos As Integer, Optional ByVal pintWidth As Integer = 0, Optional ByVal pintHeight As Integer = 0) As String
            Dim strTextXML As String = ""

            Try
                ' Line feeds are removed and carriage returns split the lines, so a Windows break
                ' works: a CR LF b gives the two lines a and b. Text separated only by LF is
                ' joined into one line, and a trailing CR adds an empty last paragraph. An empty
                ' string still yields one empty paragraph, and a null pstrText fails here and is
                ' wrapped by the Catch.
                Dim arrText() As String = pstrText.Replace(vbLf, "").Split(vbCr)

                strTextXML = "<one:Outline  xmlns:one=""" & XMLNameSpaceString & """"
                If pbolSelected = True Then strTextXML &= " selected=""all"""
                strTextXML &= ">" & vbCrLf
                strTextXML &= "  <one:Position x=""" & pintXPos.ToString & """ y=""" & pintYPos.ToString & """ />" & vbCrLf
                If pintWidth > 0 And pintHeight > 0 Then strTextXML &= "  <one:Size width=""" & pintWidth.ToString & """ height=""" & pintHeight.ToString & """ />" & vbCrLf
                strTextXML &= "  <one:OEChildren>" & vbCrLf

                For Each txt As String In arrText
                    ' Each line goes into a CDATA section so markup characters need no escaping.
                    ' Any ]]> inside the text is split across two CDATA sections: x]]>y is written
                    ' as x]] in the first section and >y in the second, and a reader rejoins them
                    ' to the original text.
                    strTextXML &= "    <one:OE alignment=""left""><one:T><![CDATA[" & txt.Replace("]]>", "]]]]><![CDATA[>") & "]]></one:T></one:OE>" & vbCrLf
                Next

                strTextXML &= "  </one:OEChildren>" & vbCrLf
                strTextXML &= "</one:Outline>" & vbCrLf

            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.CreateTextXML: " & vbCrLf & ex.Message, ex)
            End Try

            Return strTextXML
        End Function
        ''' <summary>
        ''' Maps a OneNote COM error code to an English message that begins with the code in hex.
        ''' </summary>
        Public Shared Function ErrorMessage(ByVal pintErrorCode As Integer) As String
            Dim strReturn As String

            Try
                ' Format X gives the uppercase hex of the 32-bit pattern, so a negative HRESULT
                ' such as -2147213312 becomes 80042000 and matches the first case. The uppercase
                ' output is why cases like 8004200A are written with capital letters. Positive or
                ' unlisted codes fall to Case Else.
                Dim strErrorCode As String = pintErrorCode.ToString("X")

                Select Case strErrorCode
                    Case "80042000"
                        strReturn = "Error " & strErrorCode & ": Error: Attempting to import malformed XML!"
                    Case "80042001"
                        strReturn = "Error " & strErrorCode & ": Error: Attempting to import invalid XML!"
                    Case "80042002"
                        strReturn = "Error " & strErrorCode & ": Unable to create the specified section."
                    Case "80042003"
                        strReturn = "Error " & strErrorCode & ": Unable to open the specified section."
                    Case "80042004"
                        strReturn = "Error " & strErrorCode & ": The specified section does not exist."
                    Case "80042005"
                        strReturn = "Error " & strErrorCode & ": The specified page does not exist."
                    Case "80042006"
                        strReturn = "Error " & strErrorCode & ": Unable to access the referenced file."
                    Case "80042007"
                        strReturn = "Error " & strErrorCode & ": Unrecognized image data."
                    Case "80042008"
                        strReturn = "Error " & strErrorCode & ": Unrecognized ink data."
                    Case "80042009"
                        strReturn = "Error " & strErrorCode & ": Error import html content."
                    Case "8004200A"
                        strReturn = "Error " & strErrorCode & ": Unable to navigate to the specified page."
                    Case "8004200B"
                        strReturn = "Error " & strErrorCode & ": Unable to modify read-only section."
                    Case "8004200C"
                        strReturn = "Error " & strErrorCode & ": Unable to modify read-only page."
                    Case "8004200D"
                        strReturn = "Error " & strErrorCode & ": Failed to import outline element."
                    Case "8004200E"
                        strReturn = "Error " & strErrorCode & ": The specified page object does not exist."
                    Case "8004200F"
                        strReturn = "Error " & strErrorCode & ": The specified binary object does not exist on the page."
                    Case "80042010"
                        strReturn = "Error " & strErrorCode & ": Unable to modify/delete page as last modified date didn't match"
                    Case "80042011"
                        strReturn = "Error " & strErrorCode & ": The specified page group does not exist"
                    Case "80042012"
                        strReturn = "Error " & strErrorCode & ": Specified group doesn't contain the specified page"
                    Case "80042013"
                        strReturn = "Error " & strErrorCode & ": OneNote isn't running or has no open windows"
                    Case "80042014"
                        strReturn = "Error " & strErrorCode & ": Object does not exist"
                    Case "80042015"
                        strReturn = "Error " & strErrorCode & ": Notebook does not exist."
                    Case "80042016"
                        strReturn = "Error " & strErrorCode & ": Error inserting file."
                    Case "80042017"
                        strReturn = "Error " & strErrorCode & ": Attempting to rename an entity with an invalid name."
                    Case "80042018"
                        strReturn = "Error " & strErrorCode & ": Folder does not exist."
                    Case "80042019"
                        strReturn = "Error " & strErrorCode & ": Unable to parse query text."
                    Case "8004201A"
                        strReturn = "Error " & strErrorCode & ": Destination file already exists."
                    Case "8004201B"
                        strReturn = "Error " & strErrorCode & ": The specified page is encrypted and locked."
                    Case "8004201C"
                        strReturn = "Error " & strErrorCode & ": This feature is disabled by administrator policy."
                    Case "8004201D"
                        strReturn = "Error " & strErrorCode & ": The specified page/section has not yet been replicated.  Please try again later."
                    Case "8004201E"
                        strReturn = "Error " & strErrorCode & ": The specified section is from OneNote 2003 and cannot be modified."
                    Case Else
                        strReturn = "Error " & strErrorCode & ": Non-specified COM error"
                End Select

            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.ErrorMessage: " & vbCrLf & ex.Message, ex)
            End Try

            Return strReturn
        End Function
        ''' <summary>
        ''' Parses the section XML and returns its root element's path attribute, or an empty string
        ''' when the root has none; malformed XML throws, wrapped.
        ''' </summary>
        Public Shared Function GetFilePath(ByVal pstrSectionXML As String) As String
            Dim strReturn As String = ""

            Try
                Dim xElement As XElement = XElement.Parse(pstrSectionXML)
                If Not IsNothing(xElement.Attribute("path")) Then
                    strReturn = xElement.Attribute("path").Value
                End If
            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetFilePath: " & vbCrLf & ex.Message, ex)
            End Try

            Return strReturn
        End Function
        ''' <summary>
        ''' Returns True only when the root element's local name is exactly OpenSections; the
        ''' comparison is ordinal and case-sensitive, and it ignores the namespace prefix.
        ''' </summary>
        Public Shared Function GetIsOpenSectionsNotebook(ByVal pstrNotebookXML As String) As Boolean
            Dim boolIsOpenSectionsNotebook As Boolean = False
            Try
                Dim xElement As XElement = XElement.Parse(pstrNotebookXML)
                boolIsOpenSectionsNotebook = String.Equals(xElement.Name.LocalName, "OpenSections")
            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetIsOpenSectionsNotebook: " & vbCrLf & ex.Message, ex)
            End Try
            Return boolIsOpenSectionsNotebook
        End Function
        ''' <summary>
        ''' A page counts as new when its creation and last-modified times, as read by
        ''' GetPageCreationDate and GetPageModificationDate, are equal.
        ''' </summary>
        Public Shared Function GetIsPageNew(ByVal pstrPageXML As String) As Boolean
            Dim boolIsNew As Boolean = False

            Try
                Dim datCreated As Nullable(Of DateTime) = GetPageCreationDate(pstrPageXML), datModified As Nullable(Of DateTime) = GetPageModificationDate(pstrPageXML)

                ' Nullable.Equals also returns True when both values are Nothing. A page whose two
                ' dates both fail to parse therefore counts as new, while one parsed and one not
                ' counts as not new.
                boolIsNew = Nullable.Equals(datCreated, datModified)
            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetIsPageNew: " & vbCrLf & ex.Message, ex)
            End Try

            Return boolIsNew
        End Function
        ''' <summary>
        ''' Ermittelt das Erstelldatum der pstrPageXML
        ''' </summary>
        ''' <param name="pstrPageXML">XML-String einer Page</param>
        ''' <returns>Nullable(Of DateTime), da das Erstelldatum möglicherweise nicht ermittelbar ist.</returns>
        Public Shared Function GetPageCreationDate(ByVal pstrPageXML As String) As Nullable(Of DateTime)
            Dim datReturn As Nullable(Of DateTime) = Nothing
            Try
                Dim xDocument As XDocument = XDocument.Parse(pstrPageXML), datCreation As DateTime
                ' Only the root's dateTime attribute is read. An unparsable value leaves the
                ' result Nothing, but a missing attribute makes Value fail, and that exception is
                ' rethrown wrapped. TryParse uses the current culture and turns a trailing Z time
                ' into local time, so the result can differ from the UTC text written by
                ' CreatePageXML.
                If DateTime.TryParse(xDocument.Root.Attribute("dateTime").Value, datCreation) Then
                    datReturn = datCreation
                End If
            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetPageCreationDateTime: " & vbCrLf & ex.Message, ex)
            End Try
            Return datReturn
        End Function

        Public Shared Function GetID(pstrHierarchyXML As String) As String
            Dim strReturn As String = ""
            Try

                Dim xmlDocument As XDocument = XDocument.Parse(pstrHierarchyXML)
                ' Returns the ID attribute of the parsed document's root; a root without ID
                ' throws, wrapped.
                strReturn = xmlDocument.Root.Attribute("ID").Value

            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetID: " & vbCrLf & ex.Message, ex)
            End Try
            Return strReturn

        End Function


        ''' <summary>
        ''' Ermittelt das Datum der letzten Modifikation der pstrPageXML
        ''' </summary>
        ''' <param name="pstrPageXML">XML-String einer Page</param>
        ''' <returns>Nullable(Of DateTime), da das Änderungsdatum möglicherweise nicht ermittelbar ist.</returns>
        Public Shared Function GetPageModificationDate(ByVal pstrPageXML As String) As Nullable(Of DateTime)
            Dim datReturn As Nullable(Of DateTime) = Nothing
            Try
                Dim xDocument As XDocument = XDocument.Parse(pstrPageXML), datModification As DateTime
                ' Mirrors GetPageCreationDate but reads lastModifiedTime: an unparsable value
                ' gives Nothing, and a missing attribute throws.
                If DateTime.TryParse(xDocument.Root.Attribute("lastModifiedTime").Value, datModification) Then
                    datReturn = datModification
                End If
            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetPageModificationDateTime: " & vbCrLf & ex.Message, ex)
            End Try
            Return datReturn
        End Function
        Public Shared Function GetPageTitle(ByVal pstrPageXML As String) As String
            Dim strReturn As String = ""
            Try
                Dim xmlDocument As XDocument = XDocument.Parse(pstrPageXML)
                ' Reads the root's name attribute; a missing attribute throws rather than
                ' returning an empty string.
                strReturn = xmlDocument.Root.Attribute("name").Value
            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetPageTitle: " & vbCrLf & ex.Message, ex)
            End Try
            Return strReturn
        End Function
        ''' <summary>
        ''' Searches the whole hierarchy for a Section element whose name matches pstrName, ignoring
        ''' case, and returns its ID, or an empty string when none matches.
        ''' </summary>
        Public Shared Function GetSectionIdByName(ByVal pstrHierachyXML As String, pstrName As String) As String
            Dim strReturn As String = ""

            Try
                Dim xDocument As XDocument = XDocument.Parse(pstrHierachyXML)
                Dim xLINQ As IEnumerable(Of XElement) = xDocument.Descendants().Where(Function(e) String.Equals(e.Name.LocalName, "Section", StringComparison.InvariantCultureIgnoreCase))
                ' Sections whose direct parent is a SectionGroup named OneNote_RecycleBin are
                ' filtered out first, so a section in that group with the same name is not
                ' returned; only the immediate parent is checked. Of the remaining sections the
                ' first in document order wins; for example, two sections both named Notes return
                ' the ID of the one listed first.
                Dim xMatch As XElement = xDocument.Descendants().Where(Function(e) String.Equals(e.Name.LocalName, "Section", StringComparison.InvariantCultureIgnoreCase) And (IsNothing(e.Parent) OrElse Not (String.Equals(e.Parent.Name.LocalName, "SectionGroup", StringComparison.InvariantCultureIgnoreCase) And (Not IsNothing(e.Parent.Attribute("name")) AndAlso String.Equals(e.Parent.Attribute("name").Value, "OneNote_RecycleBin", StringComparison.InvariantCultureIgnoreCase))))).ToList.FirstOrDefault(Function(e) String.Equals(e.Attribute("name").Value, pstrName, StringComparison.InvariantCultureIgnoreCase))
                If Not IsNothing(xMatch) Then
                    strReturn = xMatch.Attribute("ID").Value
                End If

            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetSectionIdByName: " & vbCrLf & ex.Message, ex)
            End Try

            Return strReturn
        End Function
        Public Shared Function GetSectionPages(ByVal pstrSectionXML As String) As List(Of XElement)
            Dim xListReturn As New List(Of XElement)

            Try
                Dim xDocument As XDocument = XDocument.Parse(pstrSectionXML)
                ' Collects every Page element at any depth, matched by local name ignoring case,
                ' in document order; no match gives an empty list. The elements stay attached to
                ' the parsed document, so their Parent and Document remain available to the
                ' caller.
                xListReturn = xDocument.Descendants().Where(Function(e) String.Equals(e.Name.LocalName, "Page", StringComparison.InvariantCultureIgnoreCase)).ToList
            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetSectionPages: " & vbCrLf & ex.Message, ex)
            End Try

            Return xListReturn
        End Function
        ''' <summary>
        ''' Finds the first direct child of the page root marked selected all or partial and returns
        ''' its Position and Size as a rectangle.
        ''' </summary>
        Public Shared Function GetSelection(ByVal pstrPageXML As String) As Rectangle
            ' Rectangle is a structure, so it starts as all zeros. With no selected child, or one
            ' that lacks Position or Size, those parts stay 0.
            Dim rectReturn As Rectangle

            Try
                Dim xDocument As XDocument = XDocument.Parse(pstrPageXML)
                Dim xMarked As XElement = xDocument.Root.Elements().FirstOrDefault(Function(e) Not IsNothing(e.Attribute("selected")) AndAlso (e.Attribute("selected").Value = "all" Or e.Attribute("selected").Value = "partial"))
                If Not IsNothing(xMarked) Then
                    ' Invariant culture makes a dot the decimal separator regardless of the
                    ' machine's locale, so 72.5 parses as 72.5 and not as 725 under a German
                    ' setting.
                    Dim numberFormat As NumberFormatInfo = CultureInfo.InvariantCulture.NumberFormat
                    Dim xItem As XElement = xMarked.Elements.FirstOrDefault(Function(e) e.Name.LocalName = "Position")
                    If Not IsNothing(xItem) Then
                        ' CInt rounds half to even, so an x of 12.5 becomes 12 and 13.5 becomes
                        ' 14; only the first Position and the first Size child are read.
                        rectReturn.X = CInt(Double.Parse(xItem.Attribute("x").Value, numberFormat))
                        rectReturn.Y = CInt(Double.Parse(xItem.Attribute("y").Value, numberFormat))
                    End If
                    xItem = xMarked.Elements.FirstOrDefault(Function(e) e.Name.LocalName = "Size")
                    If Not IsNothing(xItem) Then
                        rectReturn.Width = CInt(Double.Parse(xItem.Attribute("width").Value, numberFormat))
                        rectReturn.Height = CInt(Double.Parse(xItem.Attribute("height").Value, numberFormat))
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Fehler in OneNoteHelper.GetSelection: " & vbCrLf & ex.Message, ex)
            End Try

            Return rectReturn
        End Function
#End Region


    End Class
End Namespace
