' Builds one XML element holding a "Projekt" child per entry of SortierteListe, in that list's
' order.
Namespace Classes
Public Class Projekte
    Inherits ListeBase(Of Projekt)

    Public Function ToXElem(Optional pstrElemName As String = "Projekte") As Xml.Linq.XElement
        Dim xElem As New Xml.Linq.XElement(pstrElemName)

        SortierteListe.ForEach(Sub(o) xElem.Add(o.ToXElem("Projekt")))

        Return xElem
    End Function

End Class
End Namespace
