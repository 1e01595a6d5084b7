' Reads and writes rows of the Bankverbindungen table in the OP database through a DataAccess
' object, mapping each row to an OPBankverbindungen entity. The SQL text is built from the
' DBColumns list and cached. Selects alias every column with TableAlias so that
' CreateEntityFromDataReader can read the columns back. Insert and update bind parameters named
' after the columns, with values from CreateParamsDictFromEntity. Each public operation catches
' exceptions and returns the message through the ByRef error string, which is first set to an
' empty string, so an empty value means success.
Imports System.Text
Imports Common.VB.Classes

Namespace Classes

Public Class OPBankverbindungenRepository
  ''' <summary>
  ''' Set in the constructor through the backing field _DA; every query and every table-name lookup
  ''' in this class goes through it.
  ''' </summary>
  Private ReadOnly Property DA As Common.VB.Classes.DataAccess

  ''' <summary>
  ''' One list shared by all instances and built on first access. Its order sets the column order of
  ''' the select, insert and update text. Each name must also appear as a key in
  ''' CreateParamsDictFromEntity and as an aliased read in CreateEntityFromDataReader.
  ''' </summary>
  Public Shared ReadOnly Property DBColumns As List(Of String)
    Get
      Static sc As List(Of String) = Nothing
      If IsNothing(sc) Then
        sc = New List(Of String)
        With sc
          .Add("Nr")
          .Add("Name")
          .Add("BLZ")
          .Add("Kontonummer")
          .Add("Auftraggeber")
          .Add("Bankbezeichnung")
          .Add("Kürzel")
          .Add("FIBUKonto")
          .Add("DATEVKonto")
          .Add("Saldo")
          .Add("BIC")
          .Add("IBAN")
        End With
      End If
      Return sc
    End Get
  End Property

  Public Shared ReadOnly Property DBName As String
    Get
      Return "OP"
    End Get
  End Property

  Private ReadOnly Property SQLInsertString As String
    Get
      Static strSQL As String = ""
      If String.IsNullOrEmpty(strSQL) Then
        Dim sb As New StringBuilder
        Dim strCols As New List(Of String)
        strCols.AddRange(DBColumns)
        Dim strParams As New List(Of String)
        strCols.ForEach(Sub(col) strParams.Add(col.Replace(" ", "_").Replace("-", "_")))
        sb.Append("insert into " & DA.GetTableName(DBName, TableName))
        sb.Append(" ([" & String.Join("], [", strCols) & "])")
        sb.Append(" values (@" & String.Join(", @", strParams) & ")")
        strSQL = sb.ToString
      End If
      Return strSQL
    End Get
  End Property

  ''' <summary>
  ''' Selects each column as alias.[col] as [aliascol], for example OPBankve.[Nr] as [OPBankveNr].
  ''' The trailing ", " after the last column is cut off before the from clause, and callers append
  ''' their own where clause after this text.
  ''' </summary>
  Private ReadOnly Property SQLSelectString As String
    Get
      Static strSQL As String = ""
      If String.IsNullOrEmpty(strSQL) Then
        Dim sb As New StringBuilder
        sb.Append("select ")
        DBColumns.ForEach(Sub(strCol) sb.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], "))
        sb.Remove(sb.Length - 2, 2)
        sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
        strSQL = sb.ToString
      End If
      Return strSQL
    End Get
  End Property

  Private ReadOnly Property SQLUpdateString As String
    Get
      Static strSQL As String = ""
      If String.IsNullOrEmpty(strSQL) Then
        Dim sb As New StringBuilder
        Dim strCols As New List(Of String)
        strCols.AddRange(DBColumns)
        sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
        strCols.ForEach(Sub(strColName) sb.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", "))
        sb.Remove(sb.Length - 2, 2)
        strSQL = sb.ToString
      End If
      Return strSQL
    End Get
  End Property

  ''' <summary>
  ''' Takes up to six characters of each name: "OP" plus "Bankve" gives "OPBankve". This serves both
  ''' as the table alias and as the prefix of every selected column name.
  ''' </summary>
  Friend Shared ReadOnly Property TableAlias As String
    Get
      Return Left(DBName, 6) & Left(TableName, 6)
    End Get
  End Property

  Public Shared ReadOnly Property TableName As String
    Get
      Return "Bankverbindungen"
    End Get
  End Property

  Public Sub New(pDA As Common.VB.Classes.DataAccess)
    _DA = pDA
  End Sub

  ''' <summary>
  ''' Expects the column names produced by SQLSelectString, each prefixed with TableAlias, so it
  ''' only works on readers from that query shape. GetList hands it to DBSelect as the per-row
  ''' delegate, and each field is converted by the DataAccess helper for its type.
  ''' </summary>
  Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As OPBankverbindungen
    Dim tOPBankverbindungen As New OPBankverbindungen
    tOPBankverbindungen.Nr = DataAccess.CInt(pDataReader.Item(TableAlias & "Nr"))
    tOPBankverbindungen.Name = DataAccess.CStr(pDataReader.Item(TableAlias & "Name"))
    tOPBankverbindungen.BLZ = DataAccess.CStr(pDataReader.Item(TableAlias & "BLZ"))
    tOPBankverbindungen.Kontonummer = DataAccess.CStr(pDataReader.Item(TableAlias & "Kontonummer"))
    tOPBankverbindungen.Auftraggeber = DataAccess.CStr(pDataReader.Item(TableAlias & "Auftraggeber"))
    tOPBankverbindungen.Bankbezeichnung = DataAccess.CBool(pDataReader.Item(TableAlias & "Bankbezeichnung"))
    tOPBankverbindungen.Kürzel = DataAccess.CStr(pDataReader.Item(TableAlias & "Kürzel"))
    tOPBankverbindungen.FIBUKonto = DataAccess.CStr(pDataReader.Item(TableAlias & "FIBUKonto"))
    tOPBankverbindungen.DATEVKonto = DataAccess.CStr(pDataReader.Item(TableAlias & "DATEVKonto"))
    tOPBankverbindungen.Saldo = DataAccess.CDbl(pDataReader.Item(TableAlias & "Saldo"))
    tOPBankverbindungen.BIC = DataAccess.CStr(pDataReader.Item(TableAlias & "BIC"))
    tOPBankverbindungen.IBAN = DataAccess.CStr(pDataReader.Item(TableAlias & "IBAN"))
    Return tOPBankverbindungen
  End Function

  ''' <summary>
  ''' Keys equal the column names and so match the @ parameters of the insert and update text. Nr is
  ''' included, so an insert writes the caller's Nr value, and an update uses it in both the set
  ''' list and the where clause.
  ''' </summary>
  Private Function CreateParamsDictFromEntity(pEntity As OPBankverbindungen) As Dictionary(Of String, Object)
    Dim dicParams As New Dictionary(Of String, Object)
    dicParams.Add("Nr", pEntity.Nr)
    dicParams.Add("Name", pEntity.Name)
    dicParams.Add("BLZ", pEntity.BLZ)
    dicParams.Add("Kontonummer", pEntity.Kontonummer)
    dicParams.Add("Auftraggeber", pEntity.Auftraggeber)
    dicParams.Add("Bankbezeichnung", pEntity.Bankbezeichnung)
    dicParams.Add("Kürzel", pEntity.Kürzel)
    dicParams.Add("FIBUKonto", pEntity.FIBUKonto)
    dicParams.Add("DATEVKonto", pEntity.DATEVKonto)
    dicParams.Add("Saldo", pEntity.Saldo)
    dicParams.Add("BIC", pEntity.BIC)
    dicParams.Add("IBAN", pEntity.IBAN)
    Return dicParams
  End Function

  Public Sub Delete(pintNr As Integer, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""
    Try
      ' An Nr of 0 also matches rows whose Nr is null, so Delete(0, ...) removes unnumbered rows
      ' as well as any row with Nr 0.
      Dim strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where ([Nr] = @Nr" & If(pintNr = 0, " or [Nr] is null)", ")")

      Dim dicParams As New Dictionary(Of String, Object)
      dicParams.Add("Nr", pintNr)
      DA.DBNonQuery(DBName, strSQL, dicParams)
    Catch ex As Exception
      prefstrErrMsg = ex.Message.ToString
    End Try
  End Sub

  Public Function GetByKuerzel(pstrKuerzel As String, ByRef prefstrErrMsg As String) As OPBankverbindungen
    Dim tOPBankverbindungen As OPBankverbindungen = Nothing
    prefstrErrMsg = ""
    Try
      ' A null or empty Kürzel also matches rows whose Kürzel is null. The parameter is named
      ' Kuerzel without the umlaut, separate from the column name. GetList sets prefstrErrMsg
      ' itself and returns an empty list on failure, so its message reaches the caller here.
      Dim list = GetList("where (" & TableAlias & ".[Kürzel] = @Kuerzel" & If(String.IsNullOrEmpty(pstrKuerzel), " or " & TableAlias & ".[Kürzel] is null)", ")"), New Dictionary(Of String, Object) From {{"Kuerzel", pstrKuerzel}}, prefstrErrMsg)
      ' Only the first matching row is returned; with no match the result stays Nothing.
      If list.Count > 0 Then tOPBankverbindungen = list.Item(0)
    Catch ex As Exception
      prefstrErrMsg = ex.Message.ToString
    End Try
    Return tOPBankverbindungen
  End Function

  Public Function GetByNr(pintNr As Integer, ByRef prefstrErrMsg As String) As OPBankverbindungen
    Dim tOPBankverbindungen As OPBankverbindungen = Nothing
    prefstrErrMsg = ""
    Try
      ' Same pattern keyed on Nr: 0 also matches a null Nr, and Nothing comes back when no row
      ' matches.
      Dim list = GetList("where (" & TableAlias & ".[Nr] = @Nr" & If(pintNr = 0, " or " & TableAlias & ".[Nr] is null)", ")"), New Dictionary(Of String, Object) From {{"Nr", pintNr}}, prefstrErrMsg)
      If list.Count > 0 Then tOPBankverbindungen = list.Item(0)
    Catch ex As Exception
      prefstrErrMsg = ex.Message.ToString
    End Try
    Return tOPBankverbindungen
  End Function

  ''' <summary>
  ''' Appends the caller's where clause after the cached select text. pdicParams is Nothing when
  ''' there are no parameters. On an exception, the empty list created at the start is returned
  ''' together with the message.
  ''' </summary>
  Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of OPBankverbindungen)
    Dim listOPBankverbindungen = New List(Of OPBankverbindungen)
    prefstrErrMsg = ""
    Try
      Dim strSQL = SQLSelectString & " " & pstrAddSQL
      ' OfType keeps only the OPBankverbindungen items from the DBSelect result.
      listOPBankverbindungen = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of OPBankverbindungen).ToList
    Catch ex As Exception
      prefstrErrMsg = ex.Message.ToString
    End Try
    Return listOPBankverbindungen
  End Function

  Public Function GetList(ByRef prefstrErrMsg As String) As List(Of OPBankverbindungen)
    ' Unfiltered read of every row.
    Return GetList("", Nothing, prefstrErrMsg)
  End Function

  Public Sub Insert(pEntity As OPBankverbindungen, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""
    Try
      DA.DBNonQuery(DBName, SQLInsertString, CreateParamsDictFromEntity(pEntity))
    Catch ex As Exception
      prefstrErrMsg = ex.Message.ToString
    End Try
  End Sub

  Public Sub Update(pEntity As OPBankverbindungen, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""
    Try
      ' Uses the same null handling as Delete: an entity with Nr 0 updates every row whose Nr is 0
      ' or null.
      Dim strSQL = SQLUpdateString & " where ([Nr] = @Nr" & If(pEntity.Nr = 0, " or [Nr] is null)", ")")

      DA.DBNonQuery(DBName, strSQL, CreateParamsDictFromEntity(pEntity))
    Catch ex As Exception
      prefstrErrMsg = ex.Message.ToString
    End Try
  End Sub

End Class

End Namespace
