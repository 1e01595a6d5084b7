' Maps BWA entities to rows of the BWA table in the "Projek" database, with all database calls
' going through the DataAccess object given to the constructor. The select, insert and update SQL
' texts are built on first use from the shared DBColumns list and cached in Static locals. The
' select gives every column an alias that starts with TableAlias, and CreateEntityFromDataReader
' reads rows back by those aliases. Insert and Update fill the @ parameters from
' CreateParamsDictFromEntity, whose keys match the parameter names in the cached SQL. The public
' methods do not throw: each clears the ByRef error message and fills it from ErrorHelper when an
' exception occurs.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports Common.VB.Classes
Imports System.Data


Namespace DataClasses
Public Class BWARepository
  ''' <summary>
  ''' Set once by the constructor through the auto-property backing field _DA.
  ''' </summary>
  Private ReadOnly Property DA() As DataAccess
  Sub New(ByVal pDA As DataAccess)
    _DA = pDA

  End Sub

  ''' <summary>
  ''' Lists the columns in table order, with RecordNr as the key. Each name serves as the SQL column
  ''' name and, with spaces and hyphens replaced by underscores, as the parameter name. The Static
  ''' local in a Shared property builds the list once per process. A new column here also needs
  ''' entries in CreateEntityFromDataReader and CreateParamsDictFromEntity.
  ''' </summary>
  Shared ReadOnly Property DBColumns() As List(Of String)
    Get
      Static _DBColumns As List(Of String)
      If IsNothing(_DBColumns) Then
        _DBColumns = New List(Of String) _
          From {"RecordNr", _
                 "Datum", _
                 "Monat", _
                 "Jahr", _
                 "Erloese", _
                 "Material", _
                 "Fremdleistung", _
                 "Maschinenkosten", _
                 "Gesamtkosten", _
                 "NeutralAufwand", _
                 "NeutralErtrag", _
                 "SonstigeErloese", _
                 "KalkKosten", _
                 "ProduktivStunden"}
      End If
      Return _DBColumns
    End Get
  End Property

  Shared ReadOnly Property DBName() As String
    Get
      Return "Projek"
    End Get
  End Property

  Private ReadOnly Property SQLInsertString() As String
    Get
      Static _SQLInsertString As String = ""
      If String.IsNullOrEmpty(_SQLInsertString) Then
        Dim strCols As New System.Text.StringBuilder
        Dim arrCols As New List(Of String)
        arrCols.AddRange(DBColumns)
        arrCols.Remove("RecordNr")

        Dim arrPropNames As New List(Of String)
        ' No current column contains a space or hyphen, so every parameter name equals its column
        ' name.
        arrCols.ForEach(Sub(col) arrPropNames.Add(col.Replace(" ", "_").Replace("-", "_")))

        strCols.Append("insert into " & DA.GetTableName(DBName, TableName))
        strCols.Append(" ([" & String.Join("], [", arrCols) & "])")
        strCols.Append(" values (@" & String.Join(", @", arrPropNames) & ")")
        _SQLInsertString = strCols.ToString
      End If
      Return _SQLInsertString
    End Get
  End Property

  ''' <summary>
  ''' Each column is qualified with the alias and renamed to alias plus column. For example, with
  ''' alias "ProjekBWA", Monat becomes "ProjekBWA.[Monat] as [ProjekBWAMonat]". There is no where
  ''' clause here; GetList appends its own clause after a space.
  ''' </summary>
  Private ReadOnly Property SQLSelectString() As String
    Get
      Static _SQLSelectString As String = ""
      If String.IsNullOrEmpty(_SQLSelectString) Then
        Dim strCols As New StringBuilder
        strCols.Append("select ")
        DBColumns.ForEach(Sub(strCol As String)
                           strCols.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")

                         End Sub)
        ' Strips the ", " left after the last column.
        strCols.Remove(strCols.Length - 2, 2)

        strCols.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
        _SQLSelectString = strCols.ToString
      End If
      Return _SQLSelectString
    End Get
  End Property

  ''' <summary>
  ''' Builds only the set list, without RecordNr, and caches it per instance; Update appends the
  ''' where clause to this text.
  ''' </summary>
  Private ReadOnly Property SQLUpdateString() As String
    Get
      Static _SQLUpdateString As String = ""
      If String.IsNullOrEmpty(_SQLUpdateString) Then
        Dim strCols As New StringBuilder
        Dim arrCols As New List(Of String)
        arrCols.AddRange(DBColumns)
        arrCols.Remove("RecordNr")

        strCols.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
        arrCols.ForEach(Sub(strColName As String)
                          strCols.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                        End Sub)
        ' Strips the ", " left after the last assignment.
        strCols.Remove(strCols.Length - 2, 2)

        _SQLUpdateString = strCols.ToString
      End If
      Return _SQLUpdateString
    End Get
  End Property

  Shared ReadOnly Property TableName() As String
    Get
      Return "BWA"
    End Get
  End Property

  ''' <summary>
  ''' Left caps each part at six characters, so "Projek" and "BWA" combine to "ProjekBWA".
  ''' </summary>
  Friend ReadOnly Property TableAlias() As String
    Get
      Return Left(DBName, 6) & Left(TableName, 6)
    End Get
  End Property

  ''' <summary>
  ''' DBSelect calls this once per row. It reads the alias-prefixed column names, so it only works
  ''' with a reader whose query came from SQLSelectString.
  ''' </summary>
  Friend Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As BWA
    Dim objItem As New BWA
    objItem.RecordNr = DataAccess.CInt(pDataReader.Item(TableAlias & "RecordNr"))
    objItem.Datum = DataAccess.CDate(pDataReader.Item(TableAlias & "Datum"))
    objItem.Monat = DataAccess.CInt(pDataReader.Item(TableAlias & "Monat"))
    objItem.Jahr = DataAccess.CInt(pDataReader.Item(TableAlias & "Jahr"))
    objItem.Erloese = DataAccess.CDbl(pDataReader.Item(TableAlias & "Erloese"))
    objItem.Material = DataAccess.CDbl(pDataReader.Item(TableAlias & "Material"))
    objItem.Fremdleistung = DataAccess.CDbl(pDataReader.Item(TableAlias & "Fremdleistung"))
    objItem.Maschinenkosten = DataAccess.CDbl(pDataReader.Item(TableAlias & "Maschinenkosten"))
    objItem.Gesamtkosten = DataAccess.CDbl(pDataReader.Item(TableAlias & "Gesamtkosten"))
    objItem.NeutralAufwand = DataAccess.CDbl(pDataReader.Item(TableAlias & "NeutralAufwand"))
    objItem.NeutralErtrag = DataAccess.CDbl(pDataReader.Item(TableAlias & "NeutralErtrag"))
    objItem.SonstigeErloese = DataAccess.CDbl(pDataReader.Item(TableAlias & "SonstigeErloese"))
    objItem.KalkKosten = DataAccess.CDbl(pDataReader.Item(TableAlias & "KalkKosten"))
    objItem.ProduktivStunden = DataAccess.CDbl(pDataReader.Item(TableAlias & "ProduktivStunden"))
    Return objItem
  End Function

  ''' <summary>
  ''' The keys equal the @ parameter names because no column name needs underscore replacement.
  ''' RecordNr is always included, and callers remove it or re-add it as their SQL requires.
  ''' </summary>
  Private Function CreateParamsDictFromEntity(ByVal pEntity As BWA) As Dictionary(Of String, Object)
    Dim dicParams As New Dictionary(Of String, Object)
    dicParams.Add("RecordNr", pEntity.RecordNr)
    dicParams.Add("Datum", pEntity.Datum)
    dicParams.Add("Monat", pEntity.Monat)
    dicParams.Add("Jahr", pEntity.Jahr)
    dicParams.Add("Erloese", pEntity.Erloese)
    dicParams.Add("Material", pEntity.Material)
    dicParams.Add("Fremdleistung", pEntity.Fremdleistung)
    dicParams.Add("Maschinenkosten", pEntity.Maschinenkosten)
    dicParams.Add("Gesamtkosten", pEntity.Gesamtkosten)
    dicParams.Add("NeutralAufwand", pEntity.NeutralAufwand)
    dicParams.Add("NeutralErtrag", pEntity.NeutralErtrag)
    dicParams.Add("SonstigeErloese", pEntity.SonstigeErloese)
    dicParams.Add("KalkKosten", pEntity.KalkKosten)
    dicParams.Add("ProduktivStunden", pEntity.ProduktivStunden)
    Return dicParams
  End Function

  ''' <summary>
  ''' Any failure in the table lookup or the command ends up in prefstrErrMsg instead of being
  ''' thrown.
  ''' </summary>
  Public Sub Delete(ByVal pintRecordNr As Integer, _
  ByRef prefstrErrMsg As String)

    prefstrErrMsg = ""

    Try

      Dim strSQL As String
      strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"

      Dim dicParams As New Dictionary(Of String, Object)
      dicParams.Add("RecordNr", pintRecordNr)

      DA.DBNonQuery(DBName, strSQL, dicParams)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try

  End Sub

  ''' <summary>
  ''' Returns Nothing when no row matches or an error occurs. Only the first row is taken if several
  ''' match. GetList writes its error into the same ByRef variable, so that message reaches the
  ''' caller.
  ''' </summary>
  Public Function GetByRecordNr(ByVal pintRecordNr As Integer, _
  ByRef prefstrErrMsg As String) As BWA

    Dim objResult As BWA = Nothing
    prefstrErrMsg = ""

    Try

      Dim strAdd As String
      strAdd = "where " & TableAlias & ".[RecordNr] = @RecordNr"
      Dim dicParams As New Dictionary(Of String, Object)
      dicParams.Add("RecordNr", pintRecordNr)

      Dim objResultList As List(Of BWA) = GetList(strAdd, dicParams, prefstrErrMsg)
      If objResultList.Count > 0 Then
        objResult = objResultList(0)
      End If

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try

    Return objResult

  End Function

  ''' <summary>
  ''' Appends pstrAddSQL to the cached select after a space; an empty string leaves the select
  ''' unfiltered. On error it returns an empty list. OfType keeps only the BWA objects returned by
  ''' the callback.
  ''' </summary>
  Private Function GetList(ByVal pstrAddSQL As String, _
                           ByVal pdicParams As Dictionary(Of String, Object), _
                           ByRef prefstrErrMsg As String) As List(Of BWA)
    Dim result As New List(Of BWA)
    prefstrErrMsg = ""
    Try
      Dim strSQL As String
      strSQL = SQLSelectString & " " & pstrAddSQL

      result = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of BWA)().ToList()
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try
    Return result
  End Function

  ''' <summary>
  ''' Passes no clause and no parameters, so all rows come back in the order the database chooses.
  ''' </summary>
  Public Function GetList(ByRef prefstrErrMsg As String) As List(Of BWA)
    Dim result As List(Of BWA) = GetList("", Nothing, prefstrErrMsg)
    Return result
  End Function

  Public Sub Insert(ByVal pEntity As BWA, ByRef prefstrErrMsg As String)

    prefstrErrMsg = ""

    Try

      Dim strSQL As String
      strSQL = SQLInsertString

      Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
      dicParams.Remove("RecordNr")
      DA.DBNonQuery(DBName, strSQL, dicParams)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try

  End Sub

  ''' <summary>
  ''' The where clause targets pEntity.RecordNr, so an entity with an unknown RecordNr changes no
  ''' row.
  ''' </summary>
  Public Sub Update(ByVal pEntity As BWA, ByRef prefstrErrMsg As String)

    prefstrErrMsg = ""

    Try

      Dim strSQL As String
      strSQL = SQLUpdateString
      strSQL &= " where [RecordNr] = @RecordNr"

      Dim dicParamsOrig As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
      dicParamsOrig.Remove("RecordNr")

      ' Copying into a new dictionary and re-adding RecordNr gives the full parameter set, with
      ' RecordNr placed last.
      Dim dicParamsUI As New Dictionary(Of String, Object)
      dicParamsOrig.ToList.ForEach(Sub(kvp As KeyValuePair(Of String, Object)) dicParamsUI.Add(kvp.Key, kvp.Value))
      dicParamsUI.Add("RecordNr", pEntity.RecordNr)
      DA.DBNonQuery(DBName, strSQL, dicParamsUI)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try

  End Sub

End Class
End Namespace
