' Wraps a Google geocoder behind the generic IGeocoder interface and passes every lookup result
' through a country filter. Each of the four lookup methods awaits the matching call on the
' wrapped geocoder, then hands the results to FilterAddressesByValidCountries before returning
' them. Only Google-specific addresses whose country short name is in the shared list survive.
Imports System.Runtime.CompilerServices

Namespace Common.VB.Classes.Geocoding
Public Class Geocoder
    Implements Global.Geocoding.IGeocoder

    Private ReadOnly _googleGeocoder As Global.Geocoding.Google.GoogleGeocoder
    ''' <summary>
    ''' Shared by all instances. The match is an exact, case-sensitive comparison against each
    ''' address's country ShortName.
    ''' </summary>
    Private Shared _validCountries As String() = {"AT", "LI", "LU", "CH", "BE", "FR", "DE", "DK", "IT"}

    Public Sub New(googleGeocoder As Global.Geocoding.Google.GoogleGeocoder)
        Me._googleGeocoder = googleGeocoder
    End Sub

    Private Function FilterAddressesByValidCountries(addresses As IEnumerable(Of Global.Geocoding.Address)) As IEnumerable(Of Global.Geocoding.Address)
        ' OfType drops any result that is not a GoogleAddress, because only that type has a
        ' country component to check. ToList reads the source once.
        Dim googleAddresses = addresses.OfType(Of Global.Geocoding.Google.GoogleAddress)().ToList()
        ' When an address has no country component, ?. yields Nothing and Contains returns False,
        ' so that address is dropped. Where is lazy, so the filter runs only when the caller
        ' enumerates the result.
        addresses = googleAddresses.Where(Function(adr) _validCountries.Contains(adr(Global.Geocoding.Google.GoogleAddressType.Country)?.ShortName))
        Return addresses
    End Function
    Public Async Function GeocodeAsync(address As String) As Task(Of IEnumerable(Of Global.Geocoding.Address)) Implements Global.Geocoding.IGeocoder.GeocodeAsync
        Dim addresses As IEnumerable(Of Global.Geocoding.Address) = Await _googleGeocoder.GeocodeAsync(address)
        addresses = FilterAddressesByValidCountries(addresses)
        Return addresses
    End Function

    Public Async Function GeocodeAsync(street As String, city As String, state As String, postalCode As String, country As String) As Task(Of IEnumerable(Of Global.Geocoding.Address)) Implements Global.Geocoding.IGeocoder.GeocodeAsync
        ' The wrapped geocoder is cast to IGeocoder so that the overload taking separate address
        ' parts is called through the interface.
        Dim addresses As IEnumerable(Of Global.Geocoding.Address) = Await CType(_googleGeocoder, Global.Geocoding.IGeocoder).GeocodeAsync(street, city, state, postalCode, country)
        addresses = FilterAddressesByValidCountries(addresses)
        Return addresses
    End Function

    Public Async Function ReverseGeocodeAsync(location As Global.Geocoding.Location) As Task(Of IEnumerable(Of Global.Geocoding.Address)) Implements Global.Geocoding.IGeocoder.ReverseGeocodeAsync
        Dim addresses As IEnumerable(Of Global.Geocoding.Address) = Await _googleGeocoder.ReverseGeocodeAsync(location)
        addresses = FilterAddressesByValidCountries(addresses)
        Return addresses
    End Function

    Public Async Function ReverseGeocodeAsync(latitude As Double, longitude As Double) As Task(Of IEnumerable(Of Global.Geocoding.Address)) Implements Global.Geocoding.IGeocoder.ReverseGeocodeAsync
        Dim addresses As IEnumerable(Of Global.Geocoding.Address) = Await _googleGeocoder.ReverseGeocodeAsync(latitude, longitude)
        addresses = FilterAddressesByValidCountries(addresses)
        Return addresses
    End Function

End Class
End Namespace
