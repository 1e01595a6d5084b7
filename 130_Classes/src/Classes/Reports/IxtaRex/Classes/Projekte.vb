' Loads a list of Projekt records from an XML element: FromXElem clears the list, then creates and
' fills one Projekt per child element, in document order.
Namespace Classes.Reports.IxtaRex.Classes
    Public Class Projekte

        Private listPrj As List(Of Projekt)
        Public ReadOnly Property Liste() As List(Of Projekt)
            Get
                Return listPrj
            End Get
        End Property

        Public Sub New()
            listPrj = New List(Of Projekt)
        End Sub


        Public Sub FromXElem(pXElem As System.Xml.Linq.XElement)
            Liste.Clear()
            For Each SubElem As Xml.Linq.XElement In pXElem.Elements
                Liste.Add(New Projekt)
                Liste(Liste.Count - 1).FromXElem(SubElem)
            Next
        End Sub
    End Class
End Namespace
