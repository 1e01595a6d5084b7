' Appointment list that stores copies and rejects entries equal under Termin's = operator.
' AddTermine adds the new items, then sorts the whole list by start time and rebuilds it through
' AddTermin, so every entry is copied again.
Imports System.Xml.Linq

Namespace Classes
  Public Class Termine
    Private listCal As New List(Of Termin)
    Public ReadOnly Property Liste As List(Of Termin)
      Get
        Return Me.listCal
      End Get
    End Property

    Public Sub AddTermin(ByVal pTermin As Termin)
      If IsNothing(listCal.FirstOrDefault(Function(t) t = pTermin)) Then
        Me.listCal.Add(New Termin())
        Me.listCal(Me.listCal.Count - 1).Copy(pTermin)
      End If
    End Sub

    Public Sub AddTermine(ByVal plisTermine As IEnumerable(Of Termin))
      For Each item In plisTermine
        Me.AddTermin(item)
      Next
      ' OrderBy is stable, so appointments with equal start times keep their insertion order.
      Dim lis As List(Of Termin) = Me.listCal.OrderBy(Function(t) t.StartZeit).ToList
      Me.listCal.Clear()
      For Each item In lis
        Me.AddTermin(item)
      Next
    End Sub

    Public Function ToXElem(Optional ByVal pstrElemName As String = "Termine") As XElement
      Dim xElRet As New XElement(pstrElemName)
      Me.Liste.ForEach(Sub(o) xElRet.Add(o.ToXElem("Termin")))
      Return xElRet
    End Function
  End Class

End Namespace
