' Loads holiday data from a country-specific XML file under the server application path, falling
' back to the German file. GetDataBundesländer builds a sorted list of distinct states from the
' "bl" and "blid" attributes of every "feiertag" element. GetDataFeiertage filters those elements
' by state ID and, optionally, by year. Both rely on GlobalSettings.AppPathServer being set first,
' because the path helper throws when it is empty. Only GetDataFeiertage turns errors into an
' empty list.
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports CommonPlanBZP.DataObjects

Namespace CommonPlanBZP.Classes
Public Class FeiertageXML
    ''' <summary>
    ''' Gefundene Bundesländer liefern
    ''' </summary>
    ''' <param name="pstrNKZ"></param>
    ''' <returns></returns>
    Public Shared Function GetDataBundesländer(ByVal pstrNKZ As String) As List(Of DataObjectBundesland)
        Dim dataBundesländer As IEnumerable(Of DataObjectBundesland)

        ' The file is loaded without an existence check, so a missing file, a missing attribute or
        ' a non-integer blid makes XmlConvert.ToInt32 or Load throw to the caller.
        dataBundesländer = XDocument.Load(GetFeiertageXMLFilePath(pstrNKZ)). _
                                              Descendants("feiertag").
                                              Select(Function(ft) New DataObjectBundesland With {.Bezeichnung = ft.Attribute("bl").Value,
                                                                                                 .ID = XmlConvert.ToInt32(ft.Attribute("blid").Value)})

        ' Keeps one entry per ID, taking the name from the first element with that ID, then sorts
        ' by name; for example, twelve elements with blid 9 give one entry.
        Return dataBundesländer.GroupBy(Function(bl) bl.ID).Select(Function(g) g.First).OrderBy(Function(bl) bl.Bezeichnung).ToList
    End Function

    ''' <summary>
    ''' Gefundene Feiertage liefern
    ''' </summary>
    ''' <param name="pstrNKZ"></param>
    ''' <returns></returns>
    Public Shared Function GetDataFeiertage(ByVal pstrNKZ As String, ByVal pintBundeslandIndex As Integer, Optional ByVal pintJahr As Integer = 0) As List(Of DataObjectFeiertag)
        Dim dataFeiertage As New List(Of DataObjectFeiertag)

        Try
            Dim strFeiertageXMLFilePath As String = GetFeiertageXMLFilePath(pstrNKZ)

            If File.Exists(strFeiertageXMLFilePath) Then
                Dim xfeiertage As XDocument = XDocument.Load(strFeiertageXMLFilePath)

                ' A year of zero or less returns the state's holidays for every year in the file.
                If pintJahr > 0 Then
                    ' The state match is a string comparison, so index 9 matches blid="9" but not
                    ' blid="09".
                    Dim feiertage = xfeiertage.Descendants("feiertag").
                                               Where(Function(p) p.Attribute("blid").Value = pintBundeslandIndex.ToString And p.Attribute("jahr").Value = pintJahr.ToString).
                                               Select(Function(p) New With {.datum = p.Attribute("datum"), .bez = p.Attribute("bez")})

                    For Each ft In feiertage
                        Dim ft_datum As DateTime

                        ' Dates are parsed with the current culture, and entries that do not parse
                        ' are skipped without notice.
                        If DateTime.TryParse(ft.datum.Value, ft_datum) Then
                            dataFeiertage.Add(New DataObjectFeiertag With {.Datum = ft_datum,
                                                                           .Bezeichnung = ft.bez.Value})
                        End If
                    Next
                Else
                    Dim feiertage = xfeiertage.Descendants("feiertag").
                                               Where(Function(p) p.Attribute("blid").Value = pintBundeslandIndex.ToString).
                                               Select(Function(p) New With {.datum = p.Attribute("datum"), .bez = p.Attribute("bez")})

                    For Each ft In feiertage
                        Dim ft_datum As DateTime

                        If DateTime.TryParse(ft.datum.Value, ft_datum) Then
                            dataFeiertage.Add(New DataObjectFeiertag With {.Datum = ft_datum,
                                                                           .Bezeichnung = ft.bez.Value})
                        End If
                    Next
                End If
            End If

            Return dataFeiertage
        Catch ex As Exception
            ' Any exception, including the one from the path helper when AppPathServer is empty,
            ' yields an empty list.
            Return New List(Of DataObjectFeiertag)
        End Try
    End Function

    Private Shared Function GetFeiertageXMLFilePath(ByVal pstrNKZ As String) As String
        If String.IsNullOrEmpty(GlobalSettings.AppPathServer) Then
            Throw New InvalidOperationException("GlobalSettings.AppPathServer leer")
        End If

        ' Trimming the trailing backslash makes "X:\App\" and "X:\App" both give
        ' "X:\App\Feiertage".
        Dim strFeiertagePath As String = $"{GlobalSettings.AppPathServer.TrimEnd("\"c)}\Feiertage"

        Dim strFeiertageFileExtension = Common.VB.Classes.Laenderkennung.NKZToISOCode(pstrNKZ, False) ' z.B. "at"
        If String.IsNullOrEmpty(strFeiertageFileExtension) Then
            strFeiertageFileExtension = "DE"
        End If

        ' The lowercased ISO code becomes the extension; a code of "AT" gives Feiertage.xml.at.
        Dim strFeiertageFilePath As String = $"{strFeiertagePath}\Feiertage.xml.{strFeiertageFileExtension.ToLower}"

        ' The .de path is returned even if that file does not exist either, which leaves the
        ' callers to handle it.
        If Not File.Exists(strFeiertageFilePath) Then ' automatischer Fallback auf deutsche Feiertage
            strFeiertageFilePath = $"{strFeiertagePath}\Feiertage.xml.de"
        End If

        Return strFeiertageFilePath
    End Function
End Class
End Namespace
