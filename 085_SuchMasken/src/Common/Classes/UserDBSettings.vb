' Stores per-user settings as text in a database through EinstellungRepository, under the key
' section & "_" & property. For example, section "Grid" and property "Width" give "Grid_Width".
' WriteSetting turns String, Integer, Double and Boolean values into text, and ReadSetting parses
' that text back using the type the caller names. Both calls must therefore agree on the type for
' each key. Repository errors come back as message text and are raised as exceptions.
Imports Common.Data.Repositories
Imports Common.Data.Entities
Imports System.Globalization
Imports Common.Interfaces

Namespace Common.Classes
Public Class UserDBSettings : Implements ISettings
  Private _EinstRepo As EinstellungRepository
  Public ReadOnly Property DBName As String
    Get
      Return _EinstRepo.DBName
    End Get
  End Property
  Private ReadOnly Property EinstRepo As EinstellungRepository
    Get
      Return _EinstRepo
    End Get
  End Property

  Private _UserID As String
  Public ReadOnly Property UserID As String
    Get
      Return _UserID
    End Get
  End Property

  Public Sub New(pDA As DataAccess, pstrDBName As String, pstrUserID As String)
    _EinstRepo = New EinstellungRepository(pDA, pstrDBName)
    _UserID = pstrUserID
  End Sub

  Public Function ReadSetting(pstrSection As String, pstrProperty As String, pDataType As Type) As Object Implements ISettings.ReadSetting
    Dim strRes As String = ""
    Dim einst = EinstRepo.GetByEinstellungUserID(pstrSection & "_" & pstrProperty, UserID, strRes)

    If Not String.IsNullOrEmpty(strRes) Then
      ' Only the text before the first blank line is kept, e.g. "Fehler" & vbCrLf & vbCrLf &
      ' "Details" becomes "Fehler". A message without a blank line is used whole.
      Dim strPointX As String = If(strRes.IndexOf(vbCrLf & vbCrLf) < 0, strRes, Left(strRes, strRes.IndexOf(vbCrLf & vbCrLf)))
      Throw New Exception(strPointX)
    End If

    If IsNothing(einst) Then Return Nothing
    Dim strValue As String = einst.Wert

    ' Types are compared by their Name only. Any type other than these four throws.
    Select Case pDataType.Name
      Case GetType(String).Name : Return strValue
      ' Text that does not parse gives Nothing rather than an error, in this case and in the
      ' Double and Boolean cases.
      Case GetType(Integer).Name : Dim i As Integer = 0 : If Integer.TryParse(strValue, i) Then Return i Else Return Nothing
      ' Doubles are parsed with German number format so they match what WriteSetting stores: "2,5"
      ' reads as 2.5.
      Case GetType(Double).Name : Dim dbl As Double = 0.0 : If Double.TryParse(strValue, NumberStyles.Float, CultureInfo.CreateSpecificCulture("de-DE"), dbl) Then Return dbl Else Return Nothing
      Case GetType(Boolean).Name : Dim bool As Boolean = False : If Boolean.TryParse(strValue, bool) Then Return bool Else Return Nothing
      Case Else : Throw New ArgumentException("Der Datentyp " & pDataType.Name & " wird nicht von der Methode UserDBSettings.ReadSetting unterstützt", "pDataType")
    End Select

  End Function

  Public Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object) Implements ISettings.WriteSetting
    Dim strValue As String = ""

    ' A Nothing pValue fails here at GetType, before anything is written.
    Select Case pValue.GetType.Name
      Case GetType(String).Name : strValue = CType(pValue, String)
      ' Example: 2.5 gives "2,5000000000", and trimming the zeros leaves "2,5". 3.0 gives
      ' "3,0000000000", then "3," and finally "3". The "F" format adds no group separators.
      Case GetType(Double).Name : strValue = CType(pValue, Double).ToString("F10", CultureInfo.CreateSpecificCulture("de-DE")).TrimEnd("0"c).TrimEnd(",")
      Case GetType(Integer).Name : strValue = CType(pValue, Integer).ToString
      Case GetType(Boolean).Name : strValue = CType(pValue, Boolean).ToString
      Case Else : Throw New ArgumentException("Der Datentyp " & pValue.GetType.Name & " wird nicht von der Methode UserDBSettings.WriteSetting unterstützt", "pDataType")
    End Select

    Dim strRes As String = ""
    EinstRepo.EinstellungSpeichern(pstrSection & "_" & pstrProperty, strValue, UserID, strRes)

    If Not String.IsNullOrEmpty(strRes) Then
      Dim strPointX As String = If(strRes.IndexOf(vbCrLf & vbCrLf) < 0, strRes, Left(strRes, strRes.IndexOf(vbCrLf & vbCrLf)))
      Throw New Exception(strPointX)
    End If
    End Sub

End Class
End Namespace
