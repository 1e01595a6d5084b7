' Collects AppProjekt items in the inherited list and writes them to XML in SortierteListe order;
' added items are fresh instances filled by Copy, not the caller's objects.
Imports Common.VB.Classes

Namespace Classes
Public Class AppProjekte
    Inherits ListeBase(Of AppProjekt)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function ToXElem(Optional pstrElemName As String = "AppProjekte") As XElement

        Dim elem As New XElement(pstrElemName)

        SortierteListe.ForEach(Sub(o) elem.Add(o.ToXElem("AppProjekt")))

        Return elem

    End Function   ' ToXElem()

    Public Sub AddProjekt(pProjekt As AppProjekt)

        Liste.Add(New AppProjekt)
        ' Index Count - 1 is the entry just appended.
        Liste(Liste.Count - 1).Copy(pProjekt)

    End Sub

    Public Sub AddProjekte(plisProjekte As IEnumerable(Of AppProjekt))

        For Each Projekt As AppProjekt In plisProjekte
            AddProjekt(Projekt)
        Next

    End Sub

End Class   ' AppProjekte
End Namespace
