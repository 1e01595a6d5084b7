' Turns a sequence of position view models into an XML file whose Root element holds a Positionen
' list of Position elements. WriteXml builds the XmlPositionen root by passing each position
' through CreateXmlPosition. That method copies the position's fields and, through CreateXmlBild,
' only the images marked as selected. The root is then serialized with XmlSerializer. The nested
' Xml classes only shape the output, and their attributes set the element names.
Imports System.IO
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports ViewModels

Namespace Utils
Public Class AusschreibenPositionenXmlWriter

#Region " Fields "

    ''' <summary>
    ''' Held by reference and first enumerated in WriteXml, so each call writes whatever positions
    ''' the sequence holds at that moment.
    ''' </summary>
    Private ReadOnly _Postionen As IEnumerable(Of AusschreibenPositionViewModel)

#End Region ' Fields

#Region " Constructor "

    Public Sub New(positionen As IEnumerable(Of AusschreibenPositionViewModel))
        If positionen Is Nothing Then Throw New ArgumentNullException("positionen")
        _Postionen = positionen
    End Sub

#End Region ' Constructor

#Region " Private Methods "

    ''' <summary>
    ''' A null file extension or path becomes an empty string, so XmlSerializer writes an empty
    ''' element instead of leaving the element out.
    ''' </summary>
    Private Function CreateXmlBild(bild As AusschreibenBildViewModel) As XmlBild
        Return New XmlBild With {.BildNr = bild.BildNr,
                                 .DateiEndung = If(bild.DateiEndung, String.Empty),
                                 .DateiPfad = If(bild.DateiPfad, String.Empty)}
    End Function

    Private Function CreateXmlPosition(position As AusschreibenPositionViewModel) As XmlPosition
        Dim result As New XmlPosition With {.ArtikelNr = If(position.ArtikelNr, String.Empty),
                                            .Einheit = If(position.Einheit, String.Empty),
                                            .Kurztext = If(position.Kurztext, String.Empty),
                                            .Langtext = If(position.Langtext, String.Empty),
                                            .Menge = position.Menge,
                                            .PosArt = If(position.PosArt, String.Empty),
                                            .Preis = position.Preis,
                                            .Katalog = If(position.Katalog, String.Empty),
                                            .CatalogItem = If(position.CatalogItem, String.Empty)}
        ' Only images with IstSelektiert set are exported; a position with no selected images
        ' still gets an empty Bilder element.
        result.Bilder = (From b As AusschreibenBildViewModel In position.Bilder
                         Where b.IstSelektiert = True
                         Select CreateXmlBild(b)).ToList
        Return result
    End Function

#End Region ' Private Methods

#Region " Public Methods "

    Public Sub WriteXml(xmlFilePath As String)
        If String.IsNullOrEmpty(xmlFilePath) Then Throw New ArgumentException($"""{NameOf(xmlFilePath)}"" kann nicht NULL oder leer sein.", NameOf(xmlFilePath))
        ' For C:\out\pos.xml this gives C:\out, which is created if missing; a bare file name
        ' gives an empty string, and the file lands in the current directory.
        Dim pathName As String = Path.GetDirectoryName(xmlFilePath)
        If Not String.IsNullOrEmpty(pathName) AndAlso Directory.Exists(pathName) = False Then Directory.CreateDirectory(pathName)
        Dim xmlRoot As New XmlPositionen
        _Postionen.ToList.ForEach(Sub(pos As AusschreibenPositionViewModel)
                                    xmlRoot.Positionen.Add(CreateXmlPosition(pos))
                                  End Sub)
        Dim ser As XmlSerializer = New XmlSerializer(GetType(XmlPositionen))
        Dim ns As New System.Xml.Serialization.XmlSerializerNamespaces
        ' Mapping the empty prefix to the empty namespace keeps XmlSerializer from adding the xsi
        ' and xsd namespace declarations to the root element.
        ns.Add("", "")
        ' FileMode.Create overwrites an existing file with the new content.
        Using fs As FileStream = New FileStream(xmlFilePath, FileMode.Create)
            ser.Serialize(fs, xmlRoot, ns)
            fs.Close()
        End Using
    End Sub

#End Region ' Public Methods

#Region " Klasse XmlBild "

    Public Class XmlBild

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to create the type.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property BildNr As Integer

        Public Property DateiEndung As String

        Public Property DateiPfad As String

    End Class ' XmlBild

#End Region ' Klasse XmlBild

#Region " Klasse XmlPosition "

    Public Class XmlPosition

        Public Sub New()
        End Sub

        Public Property ArtikelNr As String
        <XmlArrayItem("Bild")>
        <XmlArray("Bilder")>
        Public Property Bilder As List(Of XmlBild)
        Public Property CatalogItem As String
        Public Property Einheit As String
        Public Property Katalog As String
        Public Property Kurztext As String
        Public Property Langtext As String
        Public Property Menge As Double
        Public Property PosArt As String
        Public Property Preis As Double

    End Class ' XmlPosition

    ''' <summary>
    ''' Renames the root element to Root; the public Positionen field is serialized like a property
    ''' and starts as an empty list, so WriteXml can add to it directly.
    ''' </summary>
    <XmlRoot("Root")>
    Public Class XmlPositionen
        <XmlArrayItem("Position")>
        <XmlArray("Positionen")>
        Public Positionen As New List(Of XmlPosition)
    End Class ' XmlPositionen

#End Region ' Klasse XmlPosition

End Class ' AusschreibenPositionenXmlWriter
End Namespace
