' Geocodes and reverse-geocodes through an injected GoogleGeocoder, then keeps only results
' located in a fixed set of nine countries. Each public overload awaits the matching Google call
' and sends its result through one shared filter. The country list is shared by all instances and
' holds two-letter codes.
Imports Geocoding
Imports Geocoding.Google

Namespace Common.VB.Classes.Geocoding
    Public Class Geocoder
        Implements IGeocoder
        ''' <summary>
        ''' Compared case-sensitively with the short name of each result's country component; an
        ''' address from a country absent here is removed from every result.
        ''' </summary>
        Private Shared _validCountries() As String = {
            "AT", ' Österreich
            "LI", 'Liechtenstein
            "LU", ' Luxemburg
            "CH", ' Schweiz
            "BE", ' Belgien
            "FR", ' Frankreich
            "DE", ' Deutschland
            "DK", ' Dänemark
            "IT" 'Italien
        }
        Private ReadOnly _googleGeocoder As GoogleGeocoder

        Sub New(googleGeocoder As GoogleGeocoder)
            Me._googleGeocoder = googleGeocoder
        End Sub

        Private Function FilterAddressesByValidCountries(addresses As IEnumerable(Of Address)) As IEnumerable(Of Address)
            ' Results that are not GoogleAddress instances are dropped, because only they expose
            ' the typed country component used below.
            Dim filtered As List(Of GoogleAddress) = addresses.OfType(Of GoogleAddress).ToList
            ' An address with no country component gives Nothing through ?. and is excluded; Where
            ' is deferred, so the check runs when the caller enumerates.
            addresses = filtered.Where(
                Function(adr) _validCountries.Contains(adr(GoogleAddressType.Country)?.ShortName))
            Return addresses
        End Function

        Public Async Function GeocodeAsync(address As String) As Task(Of IEnumerable(Of Address)) Implements IGeocoder.GeocodeAsync
            Dim filteredAddresses As IEnumerable(Of Address) = Await _googleGeocoder.GeocodeAsync(address)
            Return FilterAddressesByValidCountries(filteredAddresses)
        End Function

        Public Async Function GeocodeAsync(street As String, city As String, state As String, postalCode As String, country As String) As Task(Of IEnumerable(Of Address)) Implements IGeocoder.GeocodeAsync
            ' This overload calls through the IGeocoder interface, unlike the others, which call
            ' GoogleGeocoder members directly.
            Dim g As IGeocoder = _googleGeocoder
            Dim filteredAddresses As IEnumerable(Of Address) = Await g.GeocodeAsync(street, city, state, postalCode, country)
            Return FilterAddressesByValidCountries(filteredAddresses)
        End Function

        Public Async Function ReverseGeocodeAsync(location As Location) As Task(Of IEnumerable(Of Address)) Implements IGeocoder.ReverseGeocodeAsync
            Dim filteredAddresses As IEnumerable(Of Address) = Await _googleGeocoder.ReverseGeocodeAsync(location)
            Return FilterAddressesByValidCountries(filteredAddresses)
        End Function

        Public Async Function ReverseGeocodeAsync(latitude As Double, longitude As Double) As Task(Of IEnumerable(Of Address)) Implements IGeocoder.ReverseGeocodeAsync
            Dim filteredAddresses As IEnumerable(Of Address) = Await _googleGeocoder.ReverseGeocodeAsync(latitude, longitude)
            Return FilterAddressesByValidCountries(filteredAddresses)
        End Function
    End Class

End Namespace
