' Keeps LohnKalk entries in an in-memory list instead of the table, filled on first access with
' three wage groups numbered 0 to 2 whose amounts are all zero. Every operation keys on Nummer and
' works on that one list, which belongs to the instance, so each new instance starts from its own
' fresh seed. No method writes prefstrErrMsg.
Imports Common.ExtensionMethods
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces

Namespace Repositories
Public Class LohnKalkRepositoryMock : Implements ILohnKalkRepository

    Private _AllEntities As List(Of LohnKalk)
    Private ReadOnly Property AllEntities As List(Of LohnKalk)
        Get
            ' Seeding runs only while the list is Nothing; deleting every entry leaves an empty
            ' list, which is not reseeded.
            If IsNothing(_AllEntities) Then
                _AllEntities = New List(Of LohnKalk)
                With _AllEntities
                    ' Each seed entry has its own Nummer. Only the first is the
                    ' default wage group.
                    .Add(New LohnKalk With {
                        .Nummer = 0,
                        .Bezeichnung = "Stundensatz 47,20 €",
                        .BezLohn = 0.0,
                        .Gemeinkosten = 0.0,
                        .FixeLGK = 0.0,
                        .Gewinn = 0.0,
                        .VerLohn = 0.0,
                        .DefaultLohngruppe = True,
                        .AuslTag = 0.0})
                    .Add(New LohnKalk With {
                        .Nummer = 1,
                        .Bezeichnung = "Stundensatz erhöht 51,15",
                        .BezLohn = 0.0,
                        .Gemeinkosten = 0.0,
                        .FixeLGK = 0.0,
                        .Gewinn = 0.0,
                        .VerLohn = 0.0,
                        .DefaultLohngruppe = False,
                        .AuslTag = 0.0})
                    .Add(New LohnKalk With {
                        .Nummer = 2,
                        .Bezeichnung = "Kostendeckend 40,50",
                        .BezLohn = 0.0,
                        .Gemeinkosten = 0.0,
                        .FixeLGK = 0.0,
                        .Gewinn = 0.0,
                        .VerLohn = 0.0,
                        .DefaultLohngruppe = False,
                        .AuslTag = 0.0})
                End With
            End If
            Return _AllEntities
        End Get
    End Property

    Public Sub Delete(pintNummer As Integer, ByRef prefstrErrMsg As String) Implements ILohnKalkRepository.Delete

        ' Removes all entries with that Nummer; unlike LohnKalkRepository, key 0 matches only
        ' Nummer 0.
        AllEntities.RemoveAll(Function(o) o.Nummer = pintNummer)

    End Sub

    Public Function GetByNummer(pintNummer As Integer, ByRef prefstrErrMsg As String) As LohnKalk Implements ILohnKalkRepository.GetByNummer

        Return AllEntities.FirstOrDefault(Function(o) o.Nummer = pintNummer)

    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of LohnKalk) Implements ILohnKalkRepository.GetList

        ' Returns the backing list itself, so changes a caller makes to it alter the stored
        ' entries.
        Return AllEntities

    End Function

    Public Sub Insert(pEntity As LohnKalk, ByRef prefstrErrMsg As String) Implements ILohnKalkRepository.Insert

        ' Adds the given object without checking Nummer; after a duplicate insert, GetByNummer and
        ' Update reach only the earlier entry.
        AllEntities.Add(pEntity)

    End Sub

    Public Sub Update(pEntity As LohnKalk, ByRef prefstrErrMsg As String) Implements ILohnKalkRepository.Update

        ' Replaces the first entry with the same Nummer by pEntity.Copy; an unknown Nummer is
        ' ignored instead of inserted.
        Dim intPos As Integer = AllEntities.FindIndex(Function(o) o.Nummer = pEntity.Nummer)
        If intPos >= 0 Then
            AllEntities(intPos) = pEntity.Copy
        End If

    End Sub

End Class
End Namespace
