Imports Geocoding

Namespace Common.VB.Classes.Geocoding
''' <summary>
''' Fabrik, die anhand eines aktuellen Projektes einen passenden Geocoder zurückgibt
''' </summary>
''' <remarks>Wird verwendet, um projektabhängige Anbieterkontingente der Geokodierungsdienstleister zu nutzen</remarks>
Public Interface IGeocoderFactory
    ''' <summary>
    ''' When no postal code is passed, pstrPLZ is an empty string.
    ''' </summary>
    Function CreateGeocoder(pstrNKZ As String, Optional pstrPLZ As String = "") As IGeocoder
End Interface
End Namespace
