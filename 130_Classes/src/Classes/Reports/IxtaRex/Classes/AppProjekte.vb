' Keeps the project list for display, filled from XML with one AppProjekt per child element. Clear
' swaps the contents for a single placeholder titled "wird geladen" to show while data loads.
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes

    Public Class AppProjekte
        Private listPrj As List(Of AppProjekt)
        Public Event DatenAktualisiert()

        Public ReadOnly Property [Liste] As List(Of AppProjekt)
            Get
                Return listPrj
            End Get
        End Property

        Public Sub New()
            listPrj = New List(Of AppProjekt)
        End Sub

        Public Sub Clear()
            listPrj.Clear()
            listPrj.Add(New AppProjekt("", "wird geladen", ""))
        End Sub

        Public Sub FromXElem(pXElem As XElement)
            ' Replaces the placeholder or any earlier content, and entries keep the XML element
            ' order.
            Liste.Clear()
            Dim xeProjekte As IEnumerable(Of XElement) = pXElem.Elements()
            For Each xeProjekt In xeProjekte
                Liste.Add(New AppProjekt())
                Liste(Liste.Count - 1).FromXElem(xeProjekt)
            Next
        End Sub
    End Class

End Namespace
