' Appointment record with copying, XML export and value equality. Copy transfers the start, end,
' description, note and all-day flag; ToXElem writes all eight properties as child elements. The =
' operator compares only start, end, description and note, and Termine relies on it to reject
' duplicates.
Imports System.Xml
Imports System.Xml.Linq

Namespace Classes
  Public Class Termin
    Public Property IsAllDayEvent As Boolean
    Public Property StartZeit As DateTime
    Public Property EndeZeit As DateTime
    Public Property Bezeichnung As String = ""
    Public Property Notiz As String = ""
    Public Property GroupName As String = ""
    Public Property GroupIdentifier As String = ""
    Public Property Bildpfad As String = ""

    ''' <summary>
    ''' Leaves both times at the default DateTime and all strings empty.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal pStartzeit As DateTime,
                   ByVal pEndezeit As DateTime,
                   ByVal pBezeichnung As String,
                   ByVal pNotiz As String)
      StartZeit = pStartzeit
      EndeZeit = pEndezeit
      Bezeichnung = pBezeichnung
      Notiz = pNotiz
    End Sub

    ''' <summary>
    ''' Group name, group identifier and image path are not transferred, so the target keeps its own
    ''' values for these, which are empty on a freshly created instance.
    ''' </summary>
    Public Sub Copy(ByVal pSource As Termin)
      _StartZeit = pSource._StartZeit
      _EndeZeit = pSource._EndeZeit
      _Bezeichnung = pSource._Bezeichnung
      _Notiz = pSource._Notiz
      _IsAllDayEvent = pSource.IsAllDayEvent
    End Sub

    ''' <summary>
    ''' Gibt ein XElement zurück
    ''' </summary>
    ''' <param name="pstrElemName">Elementname</param>
    Public Function ToXElem(Optional ByVal pstrElemName As String = "Termin") As XElement
      Dim xElRet As New XElement(pstrElemName)
      Dim str As String

      str = Me.Bezeichnung
      xElRet.Add(New XElement("Bezeichnung", str))

      str = Me.Bildpfad
      xElRet.Add(New XElement("Bildpfad", str))

      ' Unspecified mode writes the date-time in ISO 8601 form without any time zone suffix.
      str = XmlConvert.ToString(Me.EndeZeit, XmlDateTimeSerializationMode.Unspecified)
      xElRet.Add(New XElement("EndeZeit", str))

      str = Me.GroupIdentifier
      xElRet.Add(New XElement("GroupIdentifier", str))

      str = Me.GroupName
      xElRet.Add(New XElement("GroupName", str))

      ' XmlConvert writes booleans as lowercase true or false.
      str = XmlConvert.ToString(Me.IsAllDayEvent)
      xElRet.Add(New XElement("IsAllDayEvent", str))

      str = Me.Notiz
      xElRet.Add(New XElement("Notiz", str))

      str = XmlConvert.ToString(Me.StartZeit, XmlDateTimeSerializationMode.Unspecified)
      xElRet.Add(New XElement("StartZeit", str))

      Return xElRet
    End Function

    ''' <summary>
    ''' Defined through = so that the two operators always give opposite results.
    ''' </summary>
    Public Shared Operator <>(ByVal pTermin1 As Termin, ByVal pTermin2 As Termin) As Boolean
      Return Not (pTermin1 = pTermin2)
    End Operator

    Public Shared Operator =(ByVal pTermin1 As Termin, ByVal pTermin2 As Termin) As Boolean
      ' Two Nothing references compare equal and exactly one Nothing compares unequal, so the
      ' field comparisons below never dereference a null.
      If (IsNothing(pTermin1) And IsNothing(pTermin2)) Then
        Return True
      ElseIf IsNothing(pTermin1) Then
        Return False
      ElseIf IsNothing(pTermin2) Then
        Return False
      ElseIf (pTermin1.StartZeit <> pTermin2.StartZeit) Then
        Return False
      ElseIf (pTermin1.EndeZeit <> pTermin2.EndeZeit) Then
        Return False
      ElseIf Not String.Equals(pTermin1.Bezeichnung, pTermin2.Bezeichnung) Then
        Return False
      ElseIf Not String.Equals(pTermin1.Notiz, pTermin2.Notiz) Then
        Return False
      Else
        Return True
      End If
    End Operator
  End Class

End Namespace
