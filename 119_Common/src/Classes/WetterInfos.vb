' Holds weather entries in a replaceable observable collection and exports them as one XML element
' with a WetterInfo child per entry, in collection order.
Imports System.Collections.ObjectModel
Imports System.Xml.Linq

Namespace Classes
  Public Class WetterInfos

    Private _Liste As New ObservableCollection(Of WetterInfo)

    Public Property Liste As ObservableCollection(Of WetterInfo)
      Get
        Return _Liste
      End Get
      Set(value As ObservableCollection(Of WetterInfo))
        _Liste = value
      End Set
    End Property

    ''' <summary>
    ''' Gibt ein XElement zurück
    ''' </summary>
    ''' <param name="pstrElemName">Elementname</param>
    Public Function ToXElem(Optional ByVal pstrElemName As String = "WetterInfos") As XElement
      Dim xElRet As New XElement(pstrElemName)
      ' ToList is needed because ObservableCollection has no ForEach; if Liste has been set to
      ' Nothing, this call throws.
      Me.Liste.ToList.ForEach(Sub(o) xElRet.Add(o.ToXElem("WetterInfo")))
      Return xElRet
    End Function
  End Class
End Namespace
