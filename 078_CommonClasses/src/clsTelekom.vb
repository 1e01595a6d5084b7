' Declares the entry points of the native Tfd.dll for platform invoke and adds no managed logic of
' its own. Every member is Shared, so callers use the class name directly without an instance.
' Handles travel as Integer values, and the declarations group them as a phonebook handle,
' search-result handles, and record and sub-record handles. Text coming back from the library is
' written into caller-supplied StringBuilder buffers whose size is passed alongside. Counts, error
' codes and coordinates come back through ByRef parameters.
Option Explicit On 

Imports System.Runtime.InteropServices

''' <summary>
''' The class holds no instance state; it only hosts the Shared declarations below.
''' </summary>
Public Class clsTelekom

#Region "TFD.DLL"
    ''' <summary>
    ''' strErrorMsg receives error text, and ulErrorMsg must not exceed the StringBuilder's
    ''' capacity; lRefCount is passed by reference so the library can update the caller's variable.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBInitEx")> _
    Public Shared Function TBInitEx(ByVal strProductPath As [String], ByVal strTempPath As [String], _
    ByVal strWorkPath As [String], ByRef lRefCount As Integer, ByVal strErrorMsg As System.Text.StringBuilder, ByVal ulErrorMsg As Integer) As Integer
    End Function

    ''' <summary>
    ''' Unlike the other text inputs, strZipCode is passed ByRef, which marshals a pointer to the
    ''' string pointer rather than the string itself.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBSetAPOLicense")> _
    Public Shared Function TBSetAPOLicense(ByVal hPhonebook As Integer, ByVal strName1 As String, _
    ByVal strName2 As String, ByVal strStreet As String, ByRef strZipCode As String, ByVal strCity As String, ByVal strKey As String) As Integer
    End Function

    ''' <summary>
    ''' Fills the buffer with at most ulAboutBoxMsg characters and needs no handle.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBGetAboutBoxInformation")> _
    Public Shared Sub TBGetAboutBoxInformation(ByVal strAboutBoxMsg As System.Text.StringBuilder, ByVal ulAboutBoxMsg As Integer)
    End Sub

    ''' <summary>
    ''' These four output buffers have no size arguments, so each StringBuilder must be created
    ''' large enough before the call; the Boolean result is marshaled as a four-byte Win32 BOOL.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBGetPhonebookVersionInfo")> _
    Public Shared Function TBGetPhonebookVersionInfo(ByVal strProductPath As System.Text.StringBuilder, ByVal strProductID As System.Text.StringBuilder, ByVal strProductUse As System.Text.StringBuilder, ByVal strDataVersion As System.Text.StringBuilder) As Boolean
    End Function

    <DllImport("Tfd.dll", EntryPoint:="TBExit")> _
    Public Shared Sub TBExit(ByVal hPhonebook As Integer)
    End Sub

    ''' <summary>
    ''' Error text for the given phonebook handle lands in the buffer, limited by lErrorMessage.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBGetLastErrorString")> _
    Public Shared Sub TBGetLastErrorString(ByVal hPhonebook As Integer, ByVal strErrorMessage As System.Text.StringBuilder, _
    ByVal lErrorMessage As Integer)
    End Sub

    ' SUCHEN NACH RECORDS IN DER DATENBANK

    <DllImport("Tfd.dll", EntryPoint:="TBSearch")> _
    Public Shared Function TBSearch(ByVal hPhonebook As Integer, ByVal strName As String, _
    ByVal strFirstname As String, ByVal strProfession As String, ByVal strCity As String, ByVal strStreet As String, _
    ByVal strZipCode As String, ByVal strAreaCode As String, ByVal strRadius As String, ByVal lXCoordinate As Integer, ByVal lYCoordinate As Integer, _
    ByVal ulAreaCodeType As Integer, ByVal ulZipCodeType As Integer, ByVal ulSearchType As Integer, _
    ByVal hWndProgress As Integer, ByRef pulNumberOfResults As Integer, ByRef plErrorCode As Long) As Integer
    End Function

    ''' <summary>
    ''' TBIsSearching and TBCancelSearch take the same phonebook handle that TBSearch receives.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBIsSearching")> _
    Public Shared Function TBIsSearching(ByVal hPhonebook As Integer) As Integer
    End Function

    <DllImport("Tfd.dll", EntryPoint:="TBCancelSearch")> _
    Public Shared Sub TBCancelSearch(ByVal hPhonebook As Integer)
    End Sub

    ' Informationen über das Suchergebnis besorgen

    <DllImport("Tfd.dll", EntryPoint:="TBGetSearchInfo")> _
    Public Shared Function TBGetSearchInfo(ByVal hTBSearchResult As Integer, ByRef pulNumberOfCities As Integer, _
    ByVal strZipCode As String, ByVal strCity As String, ByRef ulResultType As Integer) As Integer
    End Function

    ' SORTIEREN DES SUCHERGEBNISSES

    <DllImport("Tfd.dll", EntryPoint:="TBSort")> _
    Public Shared Function TBSort(ByVal hTBSearchResult As Integer, ByVal ulSortColumn As Integer, ByVal hWndProgress As Integer) As Integer
    End Function

    ''' <summary>
    ''' The sort functions take a search-result handle rather than the phonebook handle, so they are
    ''' addressed per result set.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBSetSortDirection")> _
    Public Shared Function TBSetSortDirection(ByVal hTBSearchResult As Integer, _
    ByVal ulSortDirection As Integer) As Integer
    End Function

    <DllImport("Tfd.dll", EntryPoint:="TBGetSortDirection")> _
    Public Shared Function TBGetSortDirection(ByVal hTBSearchResult As Integer) As Integer
    End Function

    <DllImport("Tfd.dll", EntryPoint:="TBIsSorting")> _
    Public Shared Function TBIsSorting(ByVal hTBSearchResult As Integer) As Integer
    End Function

    <DllImport("Tfd.dll", EntryPoint:="TBCancelSort")> _
    Public Shared Sub TBCancelSort(ByVal hTBSearchResult As Integer)
    End Sub

    ' Zugriff auf die einzelnen Daten des Suchergebnisses

    <DllImport("Tfd.dll", EntryPoint:="TBGetNumberOfResults")> _
    Public Shared Function TBGetNumberOfResults(ByVal hTBSearchResult As Integer) As Integer
    End Function

    ''' <summary>
    ''' bGetOnlyVisibleRecords is marshaled as a four-byte BOOL, whereas the comparable flags of
    ''' TBShowSubRecords and the Format functions are declared as plain Integer.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBGetRecord")> _
    Public Shared Function TBGetRecord(ByVal hTBSearchResult As Integer, _
    ByVal ulRecord As Integer, ByVal bGetOnlyVisibleRecords As Boolean, ByVal hTBRecord As Integer) As Integer
    End Function

    <DllImport("Tfd.dll", EntryPoint:="TBGetRecordType")> _
    Public Shared Function TBGetRecordType(ByVal hTBRecord As Integer) As Integer
    End Function

    <DllImport("Tfd.dll", EntryPoint:="TBGetNumberOfSubRecords")> _
    Public Shared Function TBGetNumberOfSubRecords(ByVal hTBRecord As Integer) As Integer
    End Function

    <DllImport("Tfd.dll", EntryPoint:="TBGetSubRecord")> _
    Public Shared Function TBGetSubRecord(ByVal hTBRecord As Integer, _
    ByVal iSubRecord As Integer, ByVal hTBSubRecord As Integer) As Integer
    End Function

    ''' <summary>
    ''' The field text goes into the buffer, limited by lValue; the Boolean result is marshaled as a
    ''' Win32 BOOL.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBGetRecordField")> _
    Public Shared Function TBGetRecordField(ByVal hTBRecord As Integer, _
    ByVal lField As Integer, ByVal strValue As System.Text.StringBuilder, ByVal lValue As Integer) As Boolean
    End Function

    ' Anzeige der weiteren Rufzielkopfdaten

    <DllImport("Tfd.dll", EntryPoint:="TBShowSubRecords")> _
    Public Shared Function TBShowSubRecords(ByVal hTBRecord As Integer, _
    ByVal bShow As Integer) As Integer
    End Function

    ' Zugriff auf geographische Koordinaten der Telefonbucheinträge bzw. Postleitzahlen

    <DllImport("Tfd.dll", EntryPoint:="TBGetGeoCoordinates")> _
    Public Shared Function TBGetGeoCoordinates(ByVal hPhonebook As Integer, _
    ByVal strZipCode As String, _
    ByVal strStreet As String, ByRef pX As Integer, ByRef pY As Integer) As Integer
    End Function

    ''' <summary>
    ''' Coordinates come back through the two ByRef Integer parameters.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBGetRecordGeoCoordinates")> _
    Public Shared Function TBGetRecordGeoCoordinates(ByVal hTBRecord As Integer, ByRef pX As Integer, ByRef pY As Integer) As Integer
    End Function

    ' Zeichenketten formatieren

    <DllImport("Tfd.dll", EntryPoint:="TBFormatAsAddress")> _
    Public Shared Function TBFormatAsAddress(ByVal hTBRecord As Integer, ByVal strAddress As System.Text.StringBuilder, _
    ByVal cbAddress As Integer, ByVal bWithRufnummer As Integer, ByVal bWithInternetAddress As Integer, _
    ByVal bWithName As Integer, ByVal bOnlyName As Integer) As Integer
    End Function

    ''' <summary>
    ''' cSeparator is a single Byte, so the separator must be one ANSI character; the four Integer
    ''' flags mirror those of TBFormatAsAddress.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBFormatAsListEntry")> _
    Public Shared Function TBFormatAsListEntry(ByVal hTBRecord As Integer, ByVal strAddress As System.Text.StringBuilder, _
    ByVal cbAddress As Integer, ByVal cSeparator As Byte, ByVal bWithRufnummer As Integer, ByVal bWithInternetAddress As Integer, _
    ByVal bWithName As Integer, ByVal bOnlyName As Integer) As Integer
    End Function

    ''' <summary>
    ''' Takes a generic handle, distinct from TBExit, which takes the phonebook handle.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBReleaseHandle")> _
    Public Shared Sub TBReleaseHandle(ByVal hTBHandle As Integer)
    End Sub

    ' ALLE VORWAHLEN ERMITTELN

    <DllImport("Tfd.dll", EntryPoint:="TBGetNumberOfAreaCodes")> _
    Public Shared Function TBGetNumberOfAreaCodes(ByVal hPhonebook As Integer, _
    ByVal ulAreaCodeType As Integer) As Integer
    End Function

    ''' <summary>
    ''' Pairs with TBGetNumberOfAreaCodes for the same ulAreaCodeType; the entry text fills a buffer
    ''' of cbEntry characters.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBGetAreaCodeEntry")> _
    Public Shared Function TBGetAreaCodeEntry(ByVal hPhonebook As Integer, _
    ByVal ulAreaCodeType As Integer, ByVal ulIndexAreaCode As Integer, ByVal strEntry As System.Text.StringBuilder, _
    ByVal cbEntry As Integer) As Integer
    End Function

    ' ALLE POSTLEITZAHLEN ERMITTELN

    <DllImport("Tfd.dll", EntryPoint:="TBGetNumberOfZipCodes")> _
    Public Shared Function TBGetNumberOfZipCodes(ByVal hPhonebook As Integer, _
    ByVal ulZipCodeType As Integer) As Integer
    End Function

    ''' <summary>
    ''' Mirrors TBGetAreaCodeEntry for zip codes, paired with TBGetNumberOfZipCodes and the same
    ''' ulZipCodeType.
    ''' </summary>
    <DllImport("Tfd.dll", EntryPoint:="TBGetZipCodeEntry")> _
    Public Shared Function TBGetZipCodeEntry(ByVal hPhonebook As Integer, _
    ByVal ulZipCodeType As Integer, ByVal ulIndexZipCode As Integer, ByVal strEntry As System.Text.StringBuilder, _
    ByVal cbEntry As Integer) As Integer
    End Function
#End Region
End Class
