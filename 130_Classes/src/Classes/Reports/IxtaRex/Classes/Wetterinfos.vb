' Holds a replaceable list of WetterInfo entries. FromXElem clears the current list and adds one
' WetterInfo per child element of the given element, in document order.
Namespace Classes.Reports.IxtaRex.Classes
    Public Class WetterInfos

        Private _Liste As New List(Of WetterInfo)

        Public Property Liste() As List(Of WetterInfo)
            Get
                Return _Liste
            End Get
            Set(ByVal value As List(Of WetterInfo))
                _Liste = value
            End Set
        End Property


        Public Sub FromXElem(pXElem As System.Xml.Linq.XElement)
            Liste.Clear()
            For Each SubElem As Xml.Linq.XElement In pXElem.Elements
                Liste.Add(New WetterInfo)
                Liste(Liste.Count - 1).FromXElem(SubElem)
            Next
        End Sub
    End Class
End Namespace
