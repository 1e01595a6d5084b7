' Keeps WLGruppe entities in an in-memory list and implements the repository contract over it,
' matching rows by Zaehler for Delete, GetById and Update and by Gruppe for GetByGruppe. No member
' sets prefstrErrMsg.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common.ExtensionMethods

Namespace Repositories
  Partial Public Class WLGruppeRepositoryMock
    Implements Interfaces.IWLGruppeRepository

#Region "Fields"

    Private ReadOnly Property AllEntities As List(Of Entities.WLGruppe) = New List(Of Entities.WLGruppe)

#End Region

#Region "IRepositoryBase"

    Public Sub Delete( _
      ByVal pintZaehler As Integer, _
      ByRef prefstrErrMsg As String) Implements Interfaces.IWLGruppeRepository.Delete

      ' Removes every entry with that Zaehler, not just the first; an unknown Zaehler removes
      ' nothing.
      Me.AllEntities.RemoveAll(Function(o) o.Zaehler = pintZaehler)

    End Sub

    Public Function GetById( _
      ByVal pintZaehler As Integer, _
      ByRef prefstrErrMsg As String) As Entities.WLGruppe Implements Interfaces.IWLGruppeRepository.GetById

      Return Me.AllEntities.FirstOrDefault(Function(o) o.Zaehler = pintZaehler)

    End Function

    Public Function GetList( _
      ByRef prefstrErrMsg As String) As List(Of Entities.WLGruppe) Implements Interfaces.IWLGruppeRepository.GetList

      ' Returns the stored list itself, so adding to or removing from the result changes the
      ' repository.
      Return Me.AllEntities

    End Function

#End Region

#Region "IWLGruppeRepository"

    Public Function GetByGruppe( _
      ByVal pstrGruppe As String, _
      ByRef prefstrErrMsg As String) As Entities.WLGruppe Implements Interfaces.IWLGruppeRepository.GetByGruppe

      Return Me.AllEntities.FirstOrDefault(Function(o) o.Gruppe = pstrGruppe)

    End Function

    Public Sub Insert( _
      ByVal pEntity As Entities.WLGruppe, _
      ByRef prefstrErrMsg As String) Implements Interfaces.IWLGruppeRepository.Insert

      ' Adds the entity with no Zaehler check, so inserting the same Zaehler twice leaves two
      ' entries and GetById then returns the first.
      Me.AllEntities.Add(pEntity)

    End Sub

    Public Sub Update( _
      ByVal pEntity As Entities.WLGruppe, _
      ByRef prefstrErrMsg As String) Implements Interfaces.IWLGruppeRepository.Update

      'find idx
      Dim intIdx As Integer = Me.AllEntities.FindIndex(Function(o) o.Zaehler = pEntity.Zaehler)
      If intIdx >= 0 Then
        'replace
        Me.AllEntities(intIdx) = pEntity.Copy()
      End If

    End Sub

#End Region

  End Class
End Namespace
