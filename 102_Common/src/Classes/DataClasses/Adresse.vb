' Holds one address record of a given kind (customer, prospect, supplier, architect, other or
' manual). It maps that kind to and from a one-letter code, a database container name and a
' document subfolder. GetAdressenListe builds SQL from GetDBName and TABLENAME and runs it through
' the passed DataAccess. It turns each row into an Adresse through the private InitByDataRow and
' stamps the kind from its own argument. GetAnschrift formats the stored fields into a multi-line
' postal address, and the constructor calls Clear, so a new instance starts as Manuell with every
' text field empty.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.Linq


Namespace Global.Classes.DataClasses
''' <summary>
''' Klasse speichert die Angaben einer Adresse
''' </summary>
Public Class Adresse

  ''' <summary>
  ''' Base table name; GetAdressenListe passes it, together with the container name from GetDBName,
  ''' to DataAccess.GetTableName to build the FROM clause.
  ''' </summary>
  Public Const TABLENAME As String = "Adressen"

  ' Adressarten
  Public Const KZLKUNDE As String = "K"
  Public Const KZLINTER As String = "I"
  Public Const KZLLIEFE As String = "L"
  Public Const KZLARCHI As String = "A"
  Public Const KZLSONST As String = "S"

  ''' <summary>
  ''' Backing fields for the properties below; Clear, Copy, InitByDataRow and the SELECT list each
  ''' handle them one by one, so a new field has to be added in all four places.
  ''' </summary>
  Private _AdressAnrede As String
  Private _AdressArt As EnumAdressArt
  Private _KundenNr As String
  Private _Name1 As String
  Private _Name2 As String
  Private _Name3 As String
  Private _Name4 As String
  Private _Straße As String
  Private _Postfach As String
  Private _NKZ As String
  Private _PLZ1 As String
  Private _PLZ2 As String
  Private _Ort As String
  Private _Telefon1 As String
  Private _Telefon2 As String
  Private _Telefax As String
  Private _Branche As String
  Private _Notizen As String

#Region "Properties"

  Public Property AdressAnrede As String
    Get
      Return _AdressAnrede
    End Get
    Set(value As String)
      _AdressAnrede = value
    End Set
  End Property
  Public Property AdressArt As EnumAdressArt
    Get
      Return _AdressArt
    End Get
    Set(value As EnumAdressArt)
      _AdressArt = value
    End Set
  End Property
  Public Property KundenNr As String
    Get
      Return _KundenNr
    End Get
    Set(value As String)
      _KundenNr = value
    End Set
  End Property
  Public Property Name1 As String
    Get
      Return _Name1
    End Get
    Set(value As String)
      _Name1 = value
    End Set
  End Property
  Public Property Name2 As String
    Get
      Return _Name2
    End Get
    Set(value As String)
      _Name2 = value
    End Set
  End Property
  Public Property Name3 As String
    Get
      Return _Name3
    End Get
    Set(value As String)
      _Name3 = value
    End Set
  End Property
  Public Property Name4 As String
    Get
      Return _Name4
    End Get
    Set(value As String)
      _Name4 = value
    End Set
  End Property
  Public Property Straße As String
    Get
      Return _Straße
    End Get
    Set(value As String)
      _Straße = value
    End Set
  End Property
  Public Property Postfach As String
    Get
      Return _Postfach
    End Get
    Set(value As String)
      _Postfach = value
    End Set
  End Property
  Public Property NKZ As String
    Get
      Return _NKZ
    End Get
    Set(value As String)
      _NKZ = value
    End Set
  End Property
  Public Property PLZ1 As String
    Get
      Return _PLZ1
    End Get
    Set(value As String)
      _PLZ1 = value
    End Set
  End Property
  Public Property PLZ2 As String
    Get
      Return _PLZ2
    End Get
    Set(value As String)
      _PLZ2 = value
    End Set
  End Property
  Public Property Ort As String
    Get
      Return _Ort
    End Get
    Set(value As String)
      _Ort = value
    End Set
  End Property
  Public Property Telefon1 As String
    Get
      Return _Telefon1
    End Get
    Set(value As String)
      _Telefon1 = value
    End Set
  End Property
  Public Property Telefon2 As String
    Get
      Return _Telefon2
    End Get
    Set(value As String)
      _Telefon2 = value
    End Set
  End Property
  Public Property Telefax As String
    Get
      Return _Telefax
    End Get
    Set(value As String)
      _Telefax = value
    End Set
  End Property
  Public Property Branche As String
    Get
      Return _Branche
    End Get
    Set(value As String)
      _Branche = value
    End Set
  End Property
  Public Property Notizen As String
    Get
      Return _Notizen
    End Get
    Set(value As String)
      _Notizen = value
    End Set
  End Property
#End Region

#Region "Public Enums"
  ''' <summary>
  ''' Numeric values are fixed; Manuell (0) is what Clear sets, what GetAdressArt returns for an
  ''' unknown letter, the kind for which GetDBName yields an empty string and the one
  ''' GetDokuPathSubDir files without a customer number.
  ''' </summary>
  Public Enum EnumAdressArt
    Manuell = 0
    Kunde = 1
    Interessent = 2
    Lieferant = 3
    Architekt = 4
    Sonstige = 5
  End Enum
#End Region

#Region "Constructor"
  ''' <summary>
  ''' Konstruktor
  ''' </summary>
  Public Sub New()
    ' Puts every field into its defined empty state so no string property starts as Nothing.
    Call Clear()
  End Sub
#End Region

#Region "Public Subs"

  ''' <summary>
  ''' Init aller Eigenschaften
  ''' </summary>
  Public Sub Clear()

    _AdressArt = EnumAdressArt.Manuell
    _AdressAnrede = ""
    _KundenNr = ""
    _Name1 = ""
    _Name2 = ""
    _Name3 = ""
    _Name4 = ""
    _Straße = ""
    _Postfach = ""
    _NKZ = ""
    _PLZ1 = ""
    _PLZ2 = ""
    _Ort = ""
    _Telefon1 = ""
    _Telefon2 = ""
    _Telefax = ""
    _Branche = ""
    _Notizen = ""
  End Sub

  ''' <summary>
  ''' Kopiert die Angaben einer anderen Adresse
  ''' </summary>
  Public Sub Copy(pSource As Adresse)

    ' Copies field by field from pSource, overwriting all of this instance's values including the
    ' kind; pSource must not be Nothing, since its fields are read directly.
    _AdressArt = pSource._AdressArt
    _AdressAnrede = pSource._AdressAnrede
    _KundenNr = pSource._KundenNr
    _Name1 = pSource._Name1
    _Name2 = pSource._Name2
    _Name3 = pSource._Name3
    _Name4 = pSource._Name4
    _Straße = pSource._Straße
    _Postfach = pSource._Postfach
    _NKZ = pSource._NKZ
    _PLZ1 = pSource._PLZ1
    _PLZ2 = pSource._PLZ2
    _Ort = pSource._Ort
    _Telefon1 = pSource._Telefon1
    _Telefon2 = pSource._Telefon2
    _Telefax = pSource._Telefax
    _Branche = pSource._Branche
    _Notizen = pSource._Notizen
  End Sub

#End Region

  ''' <summary>
  ''' Gibt zu einem übergebenen Adress Kürzel die Adressart zurück
  ''' </summary>
  Public Shared Function GetAdressArt(pstrAdressKuerzel As String) As Adresse.EnumAdressArt

    ' Upper-casing makes the match case-insensitive, so "k" and "K" both give Kunde; any letter
    ' without a matching constant falls to Manuell.
    Select Case pstrAdressKuerzel.ToUpper

      Case KZLKUNDE
        Return EnumAdressArt.Kunde
      Case KZLINTER
        Return EnumAdressArt.Interessent
      Case KZLLIEFE
        Return EnumAdressArt.Lieferant
      Case KZLARCHI
        Return EnumAdressArt.Architekt
      Case KZLSONST
        Return EnumAdressArt.Sonstige
      Case Else
        Return EnumAdressArt.Manuell
    End Select
  End Function

  ''' <summary>
  ''' Gibt eine Liste aller Adressen Zurrück
  ''' </summary>
  ''' <param name="penuAdressArt">Adressart</param>
  ''' <param name="outErrMsg">Fehlermeldung</param>
  Public Shared Function GetAdressenListe(pDA As Common.VB.Classes.DataAccess, penuAdressArt As EnumAdressArt, ByRef outErrMsg As String) As List(Of Adresse)

    ' Starts as Nothing, which is what the caller receives on any failure with the reason in
    ' outErrMsg, while a query returning no rows yields an empty list instead.
    GetAdressenListe = Nothing
    outErrMsg = ""

    Try

      'SQL erstellen
      Dim strSQL As String
      ' The selected column names must match the names InitByDataRow reads; a missing one makes
      ' the row lookup throw there and aborts the whole list.
      strSQL = "SELECT KundenNr, Name1, Name2, Name3, Name4, AdressAnrede, Straße, Postfach, NKZ, PLZ1, PLZ2"
      strSQL &= ", Ort, Telefon1, Telefon2, Telefax, Branche, Notizen"
      ' Rows come back ordered by KundenNr; the same container name from GetDBName is used for the
      ' table name here and for the query call below.
      strSQL &= " FROM " & pDA.GetTableName(GetDBName(penuAdressArt), Adresse.TABLENAME) & " Order By KundenNr"

      'SQL abschicken
      Dim ds As System.Data.DataSet = pDA.DBSelectDS(GetDBName(penuAdressArt), strSQL, Nothing)
      Dim retList As List(Of Adresse) = New List(Of Adresse)

      For Each myRow As System.Data.DataRow In ds.Tables(0).Rows

        Dim oA As New Adresse
        ' The kind is not a selected column, so each record takes it from the argument.
        oA.AdressArt = penuAdressArt
        ' Exit Function returns Nothing, the value set at the start, with the message
        ' InitByDataRow left in outErrMsg, discarding any rows already read.
        If Not oA.InitByDataRow(myRow, outErrMsg) Then Exit Function
        retList.Add(oA)
      Next

      Return retList

    Catch ex As Exception
      ' Exceptions from building the SQL or running the query land here; the function value stays
      ' Nothing.
      outErrMsg = ex.Message

    End Try

  End Function

  ''' <summary>
  ''' gibt die Anschrift zurück
  ''' </summary>
  Public Function GetAnschrift() As String

    GetAnschrift = ""

    ' Every part appended below ends with vbCrLf, so the returned text ends with a line break.
    Dim strZeile As String = ""
    Dim intPosKomma As Integer = 0
    Dim strAnschrift As String = ""

    ' Anrede
    If Not String.IsNullOrEmpty(AdressAnrede) Then
      strAnschrift &= AdressAnrede & Constants.vbCrLf
    End If

    ' Namen
    If Not String.IsNullOrEmpty(Name1) Then
      strZeile = Name1
      ' A comma in Name1 is read as surname, first name and swapped: for "Meier, Anna" InStr gives
      ' 6, Left takes "Meier", Mid from 7 gives "Anna", producing "Anna Meier". Only the first
      ' comma splits, so "A, B, C" becomes "B, C A".
      intPosKomma = InStr(strZeile, ",")
      If intPosKomma > 0 Then
        Dim strV As String = Trim(Left(strZeile, intPosKomma - 1))
        strZeile = Trim(Trim(Mid(strZeile, intPosKomma + 1)) & " " & strV)

      End If
      strAnschrift &= strZeile & Constants.vbCrLf
    End If
    If Not String.IsNullOrEmpty(Name2) Then strAnschrift &= Name2 & Constants.vbCrLf
    If Not String.IsNullOrEmpty(Name3) Then strAnschrift &= Name3 & Constants.vbCrLf
    If Not String.IsNullOrEmpty(Name4) Then strAnschrift &= Name4 & Constants.vbCrLf

    ' A post box replaces the street line entirely; Straße is printed only when Postfach is empty.
    If Not String.IsNullOrEmpty(Postfach) Then
      strAnschrift &= "Postfach " & Postfach & Constants.vbCrLf
    Else
      If Not String.IsNullOrEmpty(Straße) Then strAnschrift &= Straße & Constants.vbCrLf
    End If

    ' PLZ
    strZeile = ""
    ' The country code is joined with a hyphen: NKZ "D", PLZ1 "80331" and Ort "Ulm" give "D-80331
    ' Ulm".
    If Not String.IsNullOrEmpty(NKZ) Then strZeile &= NKZ & "-"
    ' PLZ2 goes with the post box when it is set, PLZ1 otherwise.
    If Not String.IsNullOrEmpty(Postfach) And Not String.IsNullOrEmpty(PLZ2) Then
      strZeile &= PLZ2 & " "
    Else
      strZeile &= PLZ1 & " "
    End If
    If Not String.IsNullOrEmpty(Ort) Then strZeile &= Ort
    ' A space is always appended after the postal code, so strZeile is never empty here; with no
    ' NKZ, postal code or Ort, Trim leaves an empty string and an empty line is still added.
    If Not String.IsNullOrEmpty(strZeile) Then strAnschrift &= strZeile.Trim & Constants.vbCrLf

    Return strAnschrift

  End Function

  ''' <summary>
  ''' Gibt zur pro Adressart, den Text für den Namen des DB Container zurück
  ''' </summary>
  ''' <param name="penuAdressArt">Adressart</param>
  ''' <returns>Text</returns>
  Public Shared Function GetDBName(penuAdressArt As EnumAdressArt) As String

    ' Maps the kind to the database container name that GetAdressenListe uses for both
    ' GetTableName and DBSelectDS; Manuell has no container and gets an empty string.
    Select Case penuAdressArt

      Case EnumAdressArt.Kunde
        Return "SKunde"
      Case EnumAdressArt.Interessent
        Return "SInter"
      Case EnumAdressArt.Lieferant
        Return "SLiefe"
      Case EnumAdressArt.Architekt
        Return "SArchi"
      Case EnumAdressArt.Sonstige
        Return "SAdres"
      Case Else
        Return ""
    End Select

  End Function

  ''' <summary>
  ''' Gibt das Pfaderl (Verzeichnis) der Adresse im Doku Pfad zurück
  ''' </summary>
  Public Shared Function GetDokuPathSubDir(pstrKundenNr As String, penuAdressArt As EnumAdressArt) As String

    ' Builds a backslash-separated relative folder, e.g. Kunde with "10025" gives "Kunden\10025";
    ' Manuell ignores the number and returns "Manuell" for every manual address.
    Select Case penuAdressArt

      Case EnumAdressArt.Kunde
        Return "Kunden\" & pstrKundenNr
      Case EnumAdressArt.Interessent
        Return "Interessenten\" & pstrKundenNr
      Case EnumAdressArt.Lieferant
        Return "Lieferanten\" & pstrKundenNr
      Case EnumAdressArt.Architekt
        Return "Architekten\" & pstrKundenNr
      Case EnumAdressArt.Sonstige
        Return "Sonstige\" & pstrKundenNr
      Case Else
        Return "Manuell"
    End Select

  End Function

  ''' <summary>
  ''' Gibt das Pfaderl (Verzeichnis) der Adresse im Doku Pfad zurück
  ''' </summary>
  Public Function GetDokuPathSubDir() As String

    ' Uses this record's own KundenNr and AdressArt with the shared overload.
    Return GetDokuPathSubDir(KundenNr, AdressArt)

  End Function

  ''' <summary>
  ''' Init der Daten aus einem Datenbankzugriff als DataRow / DataTable
  ''' </summary>
  ''' <returns>Gibt False zurück wenn Fehler aufgetreten sind</returns>
  Private Function InitByDataRow(row As System.Data.DataRow, ByRef outErrMsg As String) As Boolean

    ' False stays the result unless every assignment succeeds; fields set before a failing column
    ' keep their new values.
    InitByDataRow = False
    outErrMsg = ""

    Try

      ' Assigns through the properties from columns named as in the SELECT of GetAdressenListe;
      ' AdressArt is not touched and must be set by the caller.
      AdressAnrede = Common.VB.Classes.DataAccess.CStr(row("AdressAnrede"))
      KundenNr = Common.VB.Classes.DataAccess.CStr(row("KundenNr"))
      Name1 = Common.VB.Classes.DataAccess.CStr(row("Name1"))
      Name2 = Common.VB.Classes.DataAccess.CStr(row("Name2"))
      Name3 = Common.VB.Classes.DataAccess.CStr(row("Name3"))
      Name4 = Common.VB.Classes.DataAccess.CStr(row("Name4"))
      Straße = Common.VB.Classes.DataAccess.CStr(row("Straße"))
      Postfach = Common.VB.Classes.DataAccess.CStr(row("Postfach"))
      NKZ = Common.VB.Classes.DataAccess.CStr(row("NKZ"))
      PLZ1 = Common.VB.Classes.DataAccess.CStr(row("PLZ1"))
      PLZ2 = Common.VB.Classes.DataAccess.CStr(row("PLZ2"))
      Ort = Common.VB.Classes.DataAccess.CStr(row("Ort"))
      Telefon1 = Common.VB.Classes.DataAccess.CStr(row("Telefon1"))
      Telefon2 = Common.VB.Classes.DataAccess.CStr(row("Telefon2"))
      Telefax = Common.VB.Classes.DataAccess.CStr(row("Telefax"))
      Branche = Common.VB.Classes.DataAccess.CStr(row("Branche"))
      Notizen = Common.VB.Classes.DataAccess.CStr(row("Notizen"))

      Return True

    Catch ex As Exception
      ' A missing column or failing conversion ends here, and the exception message goes back for
      ' GetAdressenListe to pass on.
      outErrMsg = ex.Message
    End Try

  End Function

End Class
End Namespace
