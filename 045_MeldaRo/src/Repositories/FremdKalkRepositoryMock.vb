Imports Common.ExtensionMethods

Imports Common.Classes

Imports MeldaRo.Interfaces

Namespace Repositories

    ''' <summary>
    ''' In-memory repository that keeps its data only for the life of the instance. prefstrErrMsg is
    ''' never assigned, so callers keep whatever text they passed in.
    ''' </summary>
    Public Class FremdKalkRepositoryMock

        Implements IFremdKalkRepository

#Region "Private Properties"
        Private _AllEntities As List(Of Entities.FremdKalk)
        Private ReadOnly Property AllEntities() As List(Of Entities.FremdKalk)
            Get
                If IsNothing(_AllEntities) Then
                    _AllEntities = New List(Of Entities.FremdKalk)
                    With _AllEntities
                        ' Each preset has its own Nummer, so GetByNummer, Update and Delete
                        ' reach exactly one entry.
                        .Add(New Entities.FremdKalk With {.Nummer = 0, .Bezeichnung = "Gerüstbauer 0% / 10%", .Gemeinkosten = 0.0, .Gewinn = 0.0, .DefaultFremdgruppe = True})
                        .Add(New Entities.FremdKalk With {.Nummer = 1, .Bezeichnung = "Klempner 5% / 10%", .Gemeinkosten = 0.0, .Gewinn = 0.0, .DefaultFremdgruppe = False})
                        .Add(New Entities.FremdKalk With {.Nummer = 2, .Bezeichnung = "Kran/Container 0% / 8%", .Gemeinkosten = 0.0, .Gewinn = 0.0, .DefaultFremdgruppe = False})
                    End With
                End If
                Return _AllEntities
            End Get
        End Property
#End Region

#Region "Standard Repository Methods"
        ''' <summary>
        ''' Deletes a Record for FremdKalk by Id
        ''' </summary>
        ''' <param name="pintNummer">Id Of Record</param>
        Public Sub Delete(pintNummer As Integer, ByRef prefstrErrMsg As String) Implements IFremdKalkRepository.Delete
            AllEntities.RemoveAll(Function(o) o.Nummer = pintNummer)
        End Sub

        ''' <summary>
        ''' Returns the matching Entity based on the given identifier
        ''' </summary>
        ''' <param name="pintNummer"></param>
        ''' <returns>FremdKalk</returns>
        Public Function GetByNummer(pintNummer As Integer, ByRef prefstrErrMsg As String) As Entities.FremdKalk Implements IFremdKalkRepository.GetByNummer
            Return AllEntities.FirstOrDefault(Function(o) o.Nummer = pintNummer)
        End Function

        ''' <summary>
        ''' Returns a List of all existing Entities 
        ''' </summary>
        ''' <returns>List(of FremdKalk)</returns>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.FremdKalk) Implements IFremdKalkRepository.GetList
            ' Returns the internal list itself, so callers that change it change the mock's data.
            Return AllEntities
        End Function

        ''' <summary>
        ''' Persists a new FremdKalk
        ''' </summary>
        ''' <param name="pEntity"></param>
        Public Sub Insert(pEntity As Entities.FremdKalk, ByRef prefstrErrMsg As String) Implements IFremdKalkRepository.Insert
            ' Stores the passed instance itself, without calling Copy as Update does.
            AllEntities.Add(pEntity)
        End Sub

        ''' <summary>
        ''' Updates an Existing FremdKalk.
        ''' </summary>
        ''' <param name="pEntity"></param>
        Public Sub Update(pEntity As Entities.FremdKalk, ByRef prefstrErrMsg As String) Implements IFremdKalkRepository.Update
            Dim intIndex = AllEntities.FindIndex(Function(o) o.Nummer = pEntity.Nummer)
            ' When no entry has this Nummer, nothing is changed and no message is set.
            If intIndex >= 0 Then AllEntities(intIndex) = pEntity.Copy
        End Sub
#End Region

    End Class
End Namespace
