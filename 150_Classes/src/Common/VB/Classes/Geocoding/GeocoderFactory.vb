' Builds a Google geocoder that is set up from a country code. The code decides the response
' language and a country component filter, and an optional postal code filter can be added. The
' geocoder is then wrapped in Geocoder, so its results also pass the country filter.
Namespace Common.VB.Classes.Geocoding
Public Class GeocoderFactory
    Implements IGeocoderFactory

    Public Sub New()

    End Sub

    Public Function CreateGeocoder(pstrNKZ As String, Optional pstrPLZ As String = "") As Global.Geocoding.IGeocoder Implements IGeocoderFactory.CreateGeocoder
        ' ISO-Code für Sprache (für Lokalisierung)
        ' https://developers.google.com/maps/faq?hl=en&csw=1#languagesupport
        Dim strLanguage = Laenderkennung.NKZToISOCode(pstrNKZ, True)
        Dim geoCoder = New Global.Geocoding.Google.GoogleGeocoder() With {
            .ApiKey = "YOUR_GOOGLE_MAPS_API_KEY",
            .Language = strLanguage
        }

        ' ISO-2-Letter-Ländercode
        ' https://developers.google.com/maps/documentation/geocoding/?hl=de#RegionCodes
        Dim strISO2 = Laenderkennung.NKZToISOCode(pstrNKZ, False)
        ' A new list replaces any existing filters, so only the filters added here apply.
        geoCoder.ComponentFilters = New List(Of Global.Geocoding.Google.GoogleComponentFilter)
        geoCoder.ComponentFilters.Add(New Global.Geocoding.Google.GoogleComponentFilter("country", strISO2))
        ' With the default empty pstrPLZ, only the country filter is sent.
        If Not String.IsNullOrEmpty(pstrPLZ) Then
            geoCoder.ComponentFilters.Add(New Global.Geocoding.Google.GoogleComponentFilter("postal_code", pstrPLZ))
        End If

        Return New Common.VB.Classes.Geocoding.Geocoder(geoCoder)
    End Function


End Class
End Namespace
