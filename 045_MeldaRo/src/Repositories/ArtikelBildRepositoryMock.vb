' Implements IArtikelBildRepository over an in-memory list instead of a database table. The list
' is built and seeded on the first read of AllEntities, and after that every method of the same
' instance works on that one list. Reads search it, Insert appends to it, Update replaces the
' first row with a matching RecordNr, and Delete removes rows by RecordNr, so changes last only as
' long as the instance. None of the methods assigns prefstrErrMsg, so callers get back the value
' they passed in.
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces
Imports Common.ExtensionMethods

Namespace Repositories
  Public Class ArtikelBildRepositoryMock
    Implements IArtikelBildRepository


#Region "Constructor"

#End Region

#Region "Fields"
    ''' <summary>
    ''' Backing list for AllEntities; it stays Nothing until the property is first read.
    ''' </summary>
    Private _AllEntities As List(Of ArtikelBild)
#End Region

#Region "Properties"

    ''' <summary>
    '''  Vortäuschung einer Tabelle der Zuordnungen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property AllEntities As List(Of ArtikelBild)
      Get
        ' Lazy seeding runs once per instance. The seeded rows set only ArtikelNr, BildPfad and
        ' Notizen, and only the last one has a non-empty path and note.
        If IsNothing(_AllEntities) Then
          _AllEntities = New List(Of ArtikelBild)
          With _AllEntities
            .Add(New ArtikelBild With {.ArtikelNr = "Z9999864", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "M+TRE.002", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "M+kran001", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "F31108", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "kl1", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "M+FRA+01", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "M+BZ.006", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "Z0672308", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "F72475", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "F73144", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "LE00001", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "S20500010", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "LE00002", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "F27072015", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "F27072020", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "F27072025", .BildPfad = "", .Notizen = ""})
            .Add(New ArtikelBild With {.ArtikelNr = "3000068770", .BildPfad = "C:\Codex\Programme\Velvelor\Bilder\00000018.bmp", .Notizen = "Artikel 3000068770"})
          End With

        End If
        Return _AllEntities
      End Get
    End Property

#End Region

#Region "Methods"


    ''' <summary>
    ''' delete from SArtikelBild
    ''' </summary>
    ''' <param name="pintRecordNr"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <remarks></remarks>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements IArtikelBildRepository.Delete

      ' RemoveAll deletes every row with this RecordNr, not just the first one. If nothing
      ' matches, the list is left unchanged.
      AllEntities.RemoveAll(Function(o As ArtikelBild)
                              Return o.RecordNr = pintRecordNr
                            End Function)

    End Sub


    ''' <summary>
    ''' select from SArtik
    ''' </summary>
    ''' <param name="pintRecordNr"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetById(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As ArtikelBild Implements IArtikelBildRepository.GetById

      ' FirstOrDefault returns Nothing when no row has this RecordNr.
      Return AllEntities.FirstOrDefault(Function(o As ArtikelBild) As Boolean
                                          Return o.RecordNr = pintRecordNr
                                        End Function)

    End Function

    ''' <summary>
    ''' select from SArtik
    ''' </summary>
    ''' <param name="pstrArtikelNr"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <returns></returns>
    Public Function GetByArtikelNr(pstrArtikelNr As String, ByRef prefstrErrMsg As String) As ArtikelBild Implements IArtikelBildRepository.GetByArtikelNr

      Return AllEntities.FirstOrDefault(Function(o As ArtikelBild) As Boolean
                                          ' The comparison ignores case under the invariant
                                          ' culture, so "KL1" finds the seeded "kl1". If several
                                          ' rows share the number, the first in list order wins.
                                          Return String.Equals(o.ArtikelNr, pstrArtikelNr, StringComparison.InvariantCultureIgnoreCase)
                                        End Function)

    End Function

    ''' <summary>
    ''' select from SArtik
    ''' </summary>
    ''' <param name="prefstrErrMsg"></param>
    ''' <returns></returns>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ArtikelBild) Implements IArtikelBildRepository.GetList

      ' Returns the field itself, so a caller that adds or removes items changes what later calls
      ' see.
      Return AllEntities

    End Function

    ''' <summary>
    ''' insert into SArtikelBild
    ''' </summary>
    ''' <param name="pEntity"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <remarks></remarks>
    Public Sub Insert(pEntity As ArtikelBild, ByRef prefstrErrMsg As String) Implements IArtikelBildRepository.Insert

      ' Appends the caller's object as it is. RecordNr is not assigned here, and duplicates are
      ' not checked.
      AllEntities.Add(pEntity)

    End Sub

    ''' <summary>
    ''' update in SArtikelBild
    ''' </summary>
    ''' <param name="pEntity"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <remarks></remarks>
    Public Sub Update(pEntity As ArtikelBild, ByRef prefstrErrMsg As String) Implements IArtikelBildRepository.Update

      ' FindIndex returns the position of the first match, or -1 when no row has this RecordNr.
      Dim Index As Integer = AllEntities.FindIndex(Function(o As ArtikelBild)
                                                     Return o.RecordNr = pEntity.RecordNr
                                                   End Function)
      ' When no row matches, nothing is inserted and no message is set.
      If Index >= 0 Then
        ' Puts the result of pEntity.Copy in place of the matched row rather than storing pEntity
        ' itself.
        AllEntities(Index) = pEntity.Copy
      End If

    End Sub

#End Region

  End Class
End Namespace
