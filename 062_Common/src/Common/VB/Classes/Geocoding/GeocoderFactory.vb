Imports Geocoding
Imports Geocoding.Google
Namespace Common.VB.Classes.Geocoding
    Public Class GeocoderFactory
        Implements IGeocoderFactory

        Public Function CreateGeocoder(pstrNKZ As String, Optional pstrPLZ As String = "") As IGeocoder Implements IGeocoderFactory.CreateGeocoder
            ' The same code is converted twice: True gives the answer language, False the country
            ' filter code.
            Dim strLC = Laenderkennung.NKZToISOCode(pstrNKZ, True)
            Dim objGoogleGeocoder As New GoogleGeocoder With {
                            .ApiKey = "YOUR_GOOGLE_MAPS_API_KEY",
                            .Language = strLC
            }
            Dim strCC As String = Laenderkennung.NKZToISOCode(pstrNKZ, False)
            ' Each geocoder gets a new list, so filters never carry over between instances.
            objGoogleGeocoder.ComponentFilters = New List(Of GoogleComponentFilter)
            ' we know the county for the address, so lets avoid any confusion  
            objGoogleGeocoder.ComponentFilters.Add(New GoogleComponentFilter("country", strCC))
            ' we know the area code (if given), so lets avoid any confusion
            If Not String.IsNullOrEmpty(pstrPLZ) Then objGoogleGeocoder.ComponentFilters.Add(New GoogleComponentFilter("postal_code", pstrPLZ))
            ' The wrapper still discards results outside its fixed country list, even when this
            ' filter names another country.
            Return New Common.VB.Classes.Geocoding.Geocoder(objGoogleGeocoder)
        End Function

    End Class
End Namespace
