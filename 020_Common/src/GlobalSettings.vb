''' <summary>
''' Holds the application-wide constants and lookup tables that the search code shares: resource
''' paths for file-type icons, integer codes for master and detail areas, and per-category lists of
''' file extensions. ScanDirectories.StartScan picks an extension list by a BereichDetail code and
''' tests each file's uppercased extension against it, so the codes and lists here must stay in step
''' with that Select Case. Everything is module-level, so any project code can read it without
''' qualification.
''' </summary>
Module GlobalSettings

    ''' <summary>
    ''' Each image path uses the WPF pack URI form "/Assembly;component/path", so the PNG must be
    ''' built into this application's assembly as a resource at that relative path or the image will
    ''' not load.
    ''' </summary>
    Public Const IMAGE_SOURCE_LISTLABEL As String = "/WinArchiv;component/Graphics/ListLabel.png"
    Public Const IMAGE_SOURCE_OUTLOOK_SMALL As String = "/WinArchiv;component/Graphics/microsoft_office_outlook_16.png"
    Public Const IMAGE_SOURCE_ATTACHMENT As String = "/WinArchiv;component/Graphics/Attach_32.png"
    Public Const IMAGE_SOURCE_FILENOTEXIST As String = "/WinArchiv;component/Graphics/delete_32.png"
    Public Const IMAGE_SOURCE_WORD As String = "/WinArchiv;component/Graphics/word_32.png"
    Public Const IMAGE_SOURCE_JPG As String = "/WinArchiv;component/Graphics/jpg_32.png"
    Public Const IMAGE_SOURCE_M4A As String = "/WinArchiv;component/Graphics/m4a_32.png"
    Public Const IMAGE_SOURCE_PDF As String = "/WinArchiv;component/Graphics/pdf_32.png"
    Public Const IMAGE_SOURCE_PNG As String = "/WinArchiv;component/Graphics/png_32.png"
    Public Const IMAGE_SOURCE_RTF As String = "/WinArchiv;component/Graphics/rtf_32.png"
    Public Const IMAGE_SOURCE_UNKNOWN As String = "/WinArchiv;component/Graphics/question_32.png"
    Public Const IMAGE_SOURCE_MP3 As String = "/WinArchiv;component/Graphics/mp3_32.png"
    Public Const IMAGE_SOURCE_MSG As String = "/WinArchiv;component/Graphics/outlook_32.png"
    Public Const IMAGE_SOURCE_WMA As String = "/WinArchiv;component/Graphics/wma_32.png"
    Public Const IMAGE_SOURCE_BMP As String = "/WinArchiv;component/Graphics/bmp_32.png"

    ''' <summary>
    ''' These codes are Shared fields, not Const, so any code can reassign them at run time and
    ''' change every later comparison that uses them.
    ''' </summary>
    Public Structure BereichMaster
        Public Shared Alle As Integer = 0
        Public Shared Kunde As Integer = 1
        Public Shared Lieferant As Integer = 2
        Public Shared Interessent As Integer = 3
        Public Shared Architekt As Integer = 4
        Public Shared Sonstige As Integer = 5

    End Structure

    ''' <summary>
    ''' Members are listed out of numeric order; the values cover 0 to 17 and no member uses 4. In
    ''' StartScan, Alle (0) and KategorienDokument (15) accept every file, while a code with no Case
    ''' there, such as OP (7), matches no file at all.
    ''' </summary>
    Public Structure BereichDetail
        Public Shared PrjRepÜbersicht As Integer = 1
        Public Shared PrjRepDokumente As Integer = 2
        Public Shared Bautagebücher As Integer = 14
        Public Shared Besuche As Integer = 11
        Public Shared Briefe As Integer = 10
        Public Shared Bilder As Integer = 8
        Public Shared Mails As Integer = 9
        Public Shared Notizen As Integer = 3
        Public Shared OP As Integer = 7
        Public Shared SprachNotizen As Integer = 6
        Public Shared TelefonNotizen As Integer = 5
        Public Shared Verlauf As Integer = 13
        Public Shared CAD As Integer = 12
        Public Shared Alle As Integer = 0
        Public Shared KategorienDokument As Integer = 15
        Public Shared KategorienTaetigkeit As Integer = 16
        Public Shared DokuApp As Integer = 17
    End Structure

    Public OPOrdner As String() = {"nur Offene", "nur Fällige", "nur Mahnbare", "Mahnungen"}

    ''' <summary>
    ''' Entries are uppercase with the leading dot because StartScan looks them up exactly with
    ''' Array.IndexOf against FileInfo.Extension.ToUpper; a lowercase or dotless entry would never
    ''' match, so ".jpg" here would make every JPG file miss.
    ''' </summary>
    Public ExtensionsNotizen As String() = {".ANT", ".ONE", ".JNT"}
    Public ExtensionsBilder As String() = {".BMP", ".JPG", ".JPEG", ".PNG"}
    Public ExtensionsCAD As String() = {".CDC", ".CAD"}
    Public ExtensionsBriefe As String() = {".DOC", ".DOCX", ".PDF", ".RTF"}
    Public ExtensionsMails As String() = {".MSG"}
    Public ExtensionsSprachnotizen As String() = {".MP3", ".WMA", ".M4A"}
    Public ExtensionsBautagebücher As String() = {".PDF"}
    Public ExtensionsDokuApp As String() = {".PDF", ".PDF"}
    ''' <summary>
    ''' This list is a union of the other lists plus ".LL"; StartScan does not read it, since
    ''' KategorienDokument accepts all extensions there.
    ''' </summary>
    Public ExtensionsKategorien As String() = {".DOC", ".DOCX", ".PDF", ".RTF",
                                               ".LL", ".BMP", ".JPG", ".PNG", ".MSG",
                                               ".MP3", ".WMA", ".M4A", ".CDC"}

    ''' <summary>
    ''' The flag is stored as an Integer pair, 0 and 1, rather than a Boolean.
    ''' </summary>
    Public Const ALLOW_USERCREATE_FOLDER_FALSE As Integer = 0
    Public Const ALLOW_USERCREATE_FOLDER_TRUE As Integer = 1

    ''' <summary>
    ''' Each source code is one distinct character, so a stored letter maps back to exactly one of
    ''' these constants.
    ''' </summary>
    Public Const DOKU_QUELLE_DACHAPP As String = "D"
    Public Const DOKU_QUELLE_DOKUAPP As String = "K"
    Public Const DOKU_QUELLE_ZEITAPP As String = "Z"
    Public Const DOKU_QUELLE_PHOTOAPP As String = "P"

    Public Const FONT_SIZE_MENUITEMS As Integer = 13

End Module
