' Holds the text fields of one project record and renders them as a multi-line address, a one-line
' address or an XML element. Every field starts as an empty string, and both address getters read
' Length directly, so assigning Nothing to any address field makes them throw a
' NullReferenceException. Copy and ToXElem each handle all eleven fields, so a new field has to be
' added to both to be copied and serialized.
Namespace Classes
  Public Class AppProjekt
    Public Property ProjektNr As String = ""
    Public Property Bezeichnung As String = ""
    Public Property Bemerkung As String = ""
    Public Property Name As String = ""
    Public Property Strasse As String = ""
    Public Property PLZ As String = ""
    Public Property Ort As String = ""
    Public Property Telefon As String = ""
    Public Property Mobil As String = ""
    Public Property Baustelle As String = ""
    Public Property Status As String = ""

    ''' <summary>
    ''' Parts that are empty are skipped, PLZ and Ort share one line joined by a space, and the
    ''' other parts each end in vbCrLf; with Name "A", PLZ "1" and Ort "X" the result is "A" &amp;
    ''' vbCrLf &amp; "1 X" &amp; vbCrLf.
    ''' </summary>
    Public ReadOnly Property Adresse As String
      Get
        Dim dieAdresse As String = ""
        If Name.Length > 0 Then dieAdresse = Name & vbCrLf
        If Strasse.Length > 0 Then dieAdresse &= Strasse & vbCrLf
        If PLZ.Length > 0 Then dieAdresse &= PLZ & " "
        If Ort.Length > 0 Then dieAdresse &= Ort & vbCrLf
        If Telefon.Length > 1 Then dieAdresse &= "Tel: " & Telefon & vbCrLf
        If Mobil.Length > 0 Then dieAdresse &= "Mobil: " & Mobil & vbCrLf
        Return dieAdresse
      End Get
    End Property

    ''' <summary>
    ''' Uses the same parts as Adresse without the phone numbers, separated by ", " instead of line
    ''' breaks; Name "A", Strasse "B", PLZ "1" and Ort "X" give "A, B, 1 X".
    ''' </summary>
    Public ReadOnly Property AdresseEinzeilig As String
      Get
        Dim dieAdresse As String = ""
        If Name.Length > 0 Then dieAdresse = Name & ", "
        If Strasse.Length > 0 Then dieAdresse &= Strasse & ", "
        If PLZ.Length > 0 Then dieAdresse &= PLZ & " "
        If Ort.Length > 0 Then dieAdresse &= Ort
        Return dieAdresse
      End Get
    End Property

    ''' <summary>
    ''' Sets only the three identifying fields, so the address fields keep their empty defaults.
    ''' </summary>
    Public Sub New(PrjNr As String, PrjBezeichnung As String, PrjBemerk As String)
      ProjektNr = PrjNr
      Bezeichnung = PrjBezeichnung
      Bemerkung = PrjBemerk
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Overwrites all eleven fields of this instance with those of pSource, which must not be
    ''' Nothing.
    ''' </summary>
    Friend Sub Copy(pSource As AppProjekt)
      ProjektNr = pSource.ProjektNr
      Bezeichnung = pSource.Bezeichnung
      Bemerkung = pSource.Bemerkung
      Name = pSource.Name
      Strasse = pSource.Strasse
      PLZ = pSource.PLZ
      Ort = pSource.Ort
      Telefon = pSource.Telefon
      Mobil = pSource.Mobil
      Baustelle = pSource.Baustelle
      Status = pSource.Status
    End Sub

    ''' <summary>
    ''' Adds one child element per field, ordered alphabetically by element name rather than by
    ''' declaration; the root element is named AppProjekt unless the caller passes another name.
    ''' </summary>
    Public Function ToXElem(Optional pstrElemName As String = "AppProjekt") As XElement
      Dim erg As New XElement(pstrElemName)

      Dim str = Baustelle
      erg.Add(New XElement("Baustelle", str))
      str = Bemerkung
      erg.Add(New XElement("Bemerkung", str))
      str = Bezeichnung
      erg.Add(New XElement("Bezeichnung", str))
      str = Mobil
      erg.Add(New XElement("Mobil", str))
      str = Name
      erg.Add(New XElement("Name", str))
      str = Ort
      erg.Add(New XElement("Ort", str))
      str = PLZ
      erg.Add(New XElement("PLZ", str))
      str = ProjektNr
      erg.Add(New XElement("ProjektNr", str))
      str = Status
      erg.Add(New XElement("Status", str))
      str = Strasse
      erg.Add(New XElement("Strasse", str))
      str = Telefon
      erg.Add(New XElement("Telefon", str))

      Return erg
    End Function
  End Class
End Namespace
