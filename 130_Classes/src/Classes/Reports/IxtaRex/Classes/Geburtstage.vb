' Holds the birthday list, rebuilt from XML with one Geburtstag per child element in document
' order.
Imports System.Linq
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes

    Public Class Geburtstage
        Private listGeb As List(Of Geburtstag)
        Public Event DatenAktualisiert()

        Public ReadOnly Property [Liste] As List(Of Geburtstag)
            Get
                Return listGeb
            End Get
        End Property

        Public Sub New()
            listGeb = New List(Of Geburtstag)
        End Sub

        Public Sub FromXElem(pXElem As XElement)
            Liste.Clear()
            Dim xeGeburtstage As IEnumerable(Of XElement) = pXElem.Elements()
            For Each xeGeburtstag In xeGeburtstage
                ' The entry is added before it is filled, so if parsing an element throws, a
                ' partly filled entry stays at the end of the list.
                Liste.Add(New Geburtstag)
                Liste(Liste.Count - 1).FromXElem(xeGeburtstag)
            Next
        End Sub

    End Class

End Namespace
