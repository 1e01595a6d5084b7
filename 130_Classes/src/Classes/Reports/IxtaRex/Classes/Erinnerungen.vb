' Holds the reminder list, rebuilt from XML with one Erinnerung per child element in document
' order.
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes

    Public Class Erinnerungen
        Private listTat As List(Of Erinnerung)

        Public ReadOnly Property [Liste] As List(Of Erinnerung)
            Get
                Return listTat
            End Get
        End Property

        Public Sub New()
            listTat = New List(Of Erinnerung)
        End Sub

        Public Sub FromXElem(pXElem As XElement)
            Liste.Clear()
            Dim xeErinnerungen As IEnumerable(Of XElement) = pXElem.Elements()
            For Each xeErinnerung In xeErinnerungen
                ' Each entry is filled before it is added, so an element that fails to parse
                ' leaves no half-filled entry in the list.
                Dim tErinnerung As New Erinnerung
                tErinnerung.FromXElem(xeErinnerung)
                Liste.Add(tErinnerung)
            Next
        End Sub

    End Class

End Namespace
