Imports System.Collections.ObjectModel
Imports Codex.ErrorHandling
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

''' <summary>
''' Repositorio para la tabla (entidad) Firma de VELVELOR
''' </summary>
Public Class VelvelorFirmaRepository

#Region "Declaraciones"

  Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
  'La conexión a la base de datos
  Private _DA As DataAccess
  'El filtro de propiedades que se van a cargar
  Private _PropertiesFilter As New ObservableCollection(Of String)
  'Los textos SQL sólo se crearán una vez para mejorar el rendimiento
  Private _SQLInsertString As String = ""
  Private _SQLSelectString As String = ""
  Private _SQLUpdateString As String = ""

#End Region

#Region "Propiedades"

  ''' <summary>
  ''' Obtiene la conexión a la base de datos
  ''' </summary>
  ''' <returns>La conexión a la base de datos</returns>
  Private ReadOnly Property DA As DataAccess
    Get
      Return _DA
    End Get
  End Property

  ''' <summary>
  ''' Built on first access and shared by all instances. Keys are property names, used as
  ''' parameter names and alias suffixes; values are column names. Their order sets the column
  ''' order in every generated statement. A new column also needs entries in
  ''' CreateEntityFromDataReader and CreateParamsDictFromEntity.
  ''' </summary>
  Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
    Get
      If IsNothing(_DBColumnMapping) Then
        _DBColumnMapping = New Dictionary(Of String, String)
        With _DBColumnMapping
          .Add(NameOf(VelvelorFirma.RecordNr), "RecordNr")
          .Add(NameOf(VelvelorFirma.Firmenname), "Firmenname")
          .Add(NameOf(VelvelorFirma.Firmen), "Firmen")
          .Add(NameOf(VelvelorFirma.SAdres), "SAdres")
          .Add(NameOf(VelvelorFirma.SArchi), "SArchi")
          .Add(NameOf(VelvelorFirma.SInter), "SInter")
          .Add(NameOf(VelvelorFirma.SKunde), "SKunde")
          .Add(NameOf(VelvelorFirma.SLiefe), "SLiefe")
          .Add(NameOf(VelvelorFirma.SArtik), "SArtik")
          .Add(NameOf(VelvelorFirma.SLeist), "SLeist")
          .Add(NameOf(VelvelorFirma.Projek), "Projek")
          .Add(NameOf(VelvelorFirma.Repara), "Repara")
          .Add(NameOf(VelvelorFirma.Nachka), "Nachka")
          .Add(NameOf(VelvelorFirma.Statis), "Statis")
          .Add(NameOf(VelvelorFirma.Lagerd), "Lagerd")
          .Add(NameOf(VelvelorFirma.Mitarb), "Mitarb")
          .Add(NameOf(VelvelorFirma.GeändertWer), "GeändertWer")
          .Add(NameOf(VelvelorFirma.GeändertWann), "GeändertWann")
          .Add(NameOf(VelvelorFirma.AngelegtWer), "AngelegtWer")
          .Add(NameOf(VelvelorFirma.AngelegtWann), "AngelegtWann")
        End With
      End If

      Return _DBColumnMapping
    End Get
  End Property

  Public Shared ReadOnly Property DBName As String
    Get
      Return "Velvelor"
    End Get
  End Property

  ''' <summary>
  ''' Obtenga una lista de nombres de propiedades que se deben cargar para la clase.
  ''' Sólo está implementado para entidades que pueden tener una carga desigual de sus propiedades
  ''' Si la lista está vacía, se cargan todas las propiedades.
  ''' </summary>
  Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
    Get
      ' The collection itself is exposed; callers change the loaded columns by editing it, which
      ' also resets the cached SQL.
      Return _PropertiesFilter
    End Get
  End Property

  ''' <summary>
  ''' Obtiene el texto SQL que se utiliza para insertar el registro en la base de datos
  ''' Cada campo obtiene un parámetro correspondiente
  ''' </summary>
  ''' <returns>El texto SQL que se utiliza para insertar el registro en la base de datos</returns>
  Private ReadOnly Property SQLInsertString As String
    Get
      If String.IsNullOrEmpty(_SQLInsertString) Then
        Dim sb As New Text.StringBuilder
        Dim dic As New Dictionary(Of String, String)

        For Each kvp In DBColumnMapping
          ' Filter entries with no mapping key are ignored. Column and parameter lists come from
          ' the same dictionary, so the nth column always pairs with the nth parameter.
          If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
            dic.Add(kvp.Key, kvp.Value)
          End If
        Next

        Dim lstColNames = dic.Values.ToList
        Dim lstPropNames = dic.Keys.ToList

        sb.Append("insert into " & DA.GetTableName(DBName, TableName))
        sb.Append(" ([" & String.Join("], [", lstColNames) & "])")
        ' Parameter names are the property names, which are also the keys
        ' CreateParamsDictFromEntity produces under the same filter. Columns left out by the
        ' filter get no value in the insert.
        sb.Append(" values (@" & String.Join(", @", lstPropNames) & ")")

        _SQLInsertString = sb.ToString
      End If

      Return _SQLInsertString
    End Get
  End Property

  ''' <summary>
  ''' Obtiene el texto SQL que se utiliza para leer todos los registros de la tabla
  ''' El alias de la tabla se antepone al inicio de cada nombre de columna y el nombre de la columna es
  ''' puesto entre corchetes.
  ''' </summary>
  ''' <returns>El texto SQL que se utiliza para leer todos los registros</returns>
  Private ReadOnly Property SQLSelectString As String
    Get
      If String.IsNullOrEmpty(_SQLSelectString) Then
        Dim sb As New Text.StringBuilder
        Dim dicPropToCol As New Dictionary(Of String, String)

        For Each kvp In DBColumnMapping
          If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
            dicPropToCol.Add(kvp.Key, kvp.Value)
          End If
        Next

        sb.Append("select ")
        For Each kvp In dicPropToCol
          ' Each column is aliased as TableAlias plus property name, e.g. [VelvelorFirmaRecordNr].
          ' This keeps result names unique when the select is joined with other tables, and
          ' these are the exact names the reader mapping searches for.
          sb.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
        Next
        ' Drops the trailing ", " after the last column. This assumes at least one column was
        ' appended.
        sb.Remove(sb.Length - 2, 2)
        sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

        _SQLSelectString = sb.ToString
      End If

      Return _SQLSelectString
    End Get
  End Property

  ''' <summary>
  ''' Obtiene el texto SQL que se utiliza para actualizar el registro en la base de datos
  ''' Cada campo obtiene un parámetro correspondiente
  ''' </summary>
  ''' <returns>El texto SQL que se utiliza para actualizar el registro en la base de datos</returns>
  Private ReadOnly Property SQLUpdateString As String
    Get
      If String.IsNullOrEmpty(_SQLUpdateString) Then
        Dim sb As New Text.StringBuilder
        Dim dic As New Dictionary(Of String, String)

        For Each kvp In DBColumnMapping
          If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
            dic.Add(kvp.Key, kvp.Value)
          End If
        Next

        sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
        For Each kvp In dic
          sb.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
        Next
        ' Drops the trailing ", " from the set list. The where clause is appended by Update, not
        ' cached here.
        sb.Remove(sb.Length - 2, 2)

        _SQLUpdateString = sb.ToString
      End If

      Return _SQLUpdateString
    End Get
  End Property

  Friend Shared ReadOnly Property TableAlias As String
    Get
      ' Left keeps at most six characters of each name, so "Velvelor" and "Firma" give the alias
      ' "VelvelorFirma". The select string uses it both as the table alias and as the prefix of
      ' every column alias, and CreateEntityFromDataReader looks columns up by the same prefix,
      ' so all three must agree.
      Return Left(DBName, 6) & Left(TableName, 6)
    End Get
  End Property

  ''' <summary>
  ''' Obtiene el nombre de la tabla en la base de datos
  ''' </summary>
  ''' <returns>El nombre de la tabla en la base de datos</returns>
  Public Shared ReadOnly Property TableName As String
    Get
      Return "Firma"
    End Get
  End Property

#End Region

#Region "EventHandler"

  ''' <summary>
  ''' The three SQL strings are cached per instance for the current filter. Any change to
  ''' PropertiesFilter clears them so the next access rebuilds them with the new column set.
  ''' </summary>
  Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
    _SQLInsertString = String.Empty
    _SQLSelectString = String.Empty
    _SQLUpdateString = String.Empty
  End Sub

#End Region

#Region "Konstruktoren und Destructoren"

  ''' <summary>
  ''' Crea una nueva instancia del repositorio
  ''' </summary>
  ''' <param name="pDA">La conexión a la base de datos</param>
  Public Sub New(pDA As DataAccess)
    _DA = pDA

    ' Removing before adding keeps the handler attached exactly once.
    RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
  End Sub

#End Region

#Region "Methoden"

  ''' <summary>
  ''' Crea una nueva instancia de la clase cargando los datos del DataReaders
  ''' </summary>
  ''' <param name="pDataReader">El DataReader que se usa para cargar los datos</param>
  Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As VelvelorFirma
    ' Collects the result column names by ordinal; the array elements are unused, only their
    ' indexes. With FieldCount 0 the list is empty and every property keeps its default.
    Dim lstColumns = (New Integer(pDataReader.FieldCount - 1) {}) _
        .[Select](Function(zero, index) pDataReader.GetName(index)).ToList
    Dim intIndex As Integer

    Dim row As New VelvelorFirma()

    With row
      ' Columns missing from the reader, for example those left out by PropertiesFilter, leave
      ' the property untouched. Matching is exact and case-sensitive on alias plus property
      ' name.
      intIndex = lstColumns.IndexOf(TableAlias & "RecordNr")
      If intIndex >= 0 Then
        .RecordNr = DataAccess.CInt(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "Firmenname")
      If intIndex >= 0 Then
        .Firmenname = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "Firmen")
      If intIndex >= 0 Then
        .Firmen = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "SAdres")
      If intIndex >= 0 Then
        .SAdres = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "SArchi")
      If intIndex >= 0 Then
        .SArchi = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "SInter")
      If intIndex >= 0 Then
        .SInter = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "SKunde")
      If intIndex >= 0 Then
        .SKunde = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "SLiefe")
      If intIndex >= 0 Then
        .SLiefe = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "SArtik")
      If intIndex >= 0 Then
        .SArtik = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "SLeist")
      If intIndex >= 0 Then
        .SLeist = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "Projek")
      If intIndex >= 0 Then
        .Projek = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "Repara")
      If intIndex >= 0 Then
        .Repara = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "Nachka")
      If intIndex >= 0 Then
        .Nachka = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "Statis")
      If intIndex >= 0 Then
        .Statis = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "Lagerd")
      If intIndex >= 0 Then
        .Lagerd = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "Mitarb")
      If intIndex >= 0 Then
        .Mitarb = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "GeändertWer")
      If intIndex >= 0 Then
        .GeändertWer = DataAccess.CStr(pDataReader(intIndex))
      End If

      ' Audit timestamps are read as strings, like the other text fields.
      intIndex = lstColumns.IndexOf(TableAlias & "GeändertWann")
      If intIndex >= 0 Then
        .GeändertWann = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "AngelegtWer")
      If intIndex >= 0 Then
        .AngelegtWer = DataAccess.CStr(pDataReader(intIndex))
      End If

      intIndex = lstColumns.IndexOf(TableAlias & "AngelegtWann")
      If intIndex >= 0 Then
        .AngelegtWann = DataAccess.CStr(pDataReader(intIndex))
      End If
    End With

    Return row
  End Function

  ''' <summary>
  ''' Crea un diccionario de nombres de parámetros a partir de los valores de una clase
  ''' </summary>
  ''' <param name="pEntity">La instancia de la clase a procesar</param>
  ''' <returns>Un diccionario con nombres de parámetros y valores de propiedades</returns>
  Private Function CreateParamsDictFromEntity(pEntity As VelvelorFirma) As Dictionary(Of String, Object)
    Dim dicParams As New Dictionary(Of String, Object)

    With dicParams
      ' The filter test must match the one used to build the SQL strings. Otherwise a parameter
      ' is missing from, or extra to, the statement.
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.RecordNr)) Then
        .Add(NameOf(VelvelorFirma.RecordNr), pEntity.RecordNr)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.Firmenname)) Then
        .Add(NameOf(VelvelorFirma.Firmenname), pEntity.Firmenname)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.Firmen)) Then
        .Add(NameOf(VelvelorFirma.Firmen), pEntity.Firmen)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.SAdres)) Then
        .Add(NameOf(VelvelorFirma.SAdres), pEntity.SAdres)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.SArchi)) Then
        .Add(NameOf(VelvelorFirma.SArchi), pEntity.SArchi)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.SInter)) Then
        .Add(NameOf(VelvelorFirma.SInter), pEntity.SInter)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.SKunde)) Then
        .Add(NameOf(VelvelorFirma.SKunde), pEntity.SKunde)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.SLiefe)) Then
        .Add(NameOf(VelvelorFirma.SLiefe), pEntity.SLiefe)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.SArtik)) Then
        .Add(NameOf(VelvelorFirma.SArtik), pEntity.SArtik)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.SLeist)) Then
        .Add(NameOf(VelvelorFirma.SLeist), pEntity.SLeist)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.Projek)) Then
        .Add(NameOf(VelvelorFirma.Projek), pEntity.Projek)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.Repara)) Then
        .Add(NameOf(VelvelorFirma.Repara), pEntity.Repara)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.Nachka)) Then
        .Add(NameOf(VelvelorFirma.Nachka), pEntity.Nachka)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.Statis)) Then
        .Add(NameOf(VelvelorFirma.Statis), pEntity.Statis)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.Lagerd)) Then
        .Add(NameOf(VelvelorFirma.Lagerd), pEntity.Lagerd)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.Mitarb)) Then
        .Add(NameOf(VelvelorFirma.Mitarb), pEntity.Mitarb)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.GeändertWer)) Then
        .Add(NameOf(VelvelorFirma.GeändertWer), pEntity.GeändertWer)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.GeändertWann)) Then
        .Add(NameOf(VelvelorFirma.GeändertWann), pEntity.GeändertWann)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.AngelegtWer)) Then
        .Add(NameOf(VelvelorFirma.AngelegtWer), pEntity.AngelegtWer)
      End If

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VelvelorFirma.AngelegtWann)) Then
        .Add(NameOf(VelvelorFirma.AngelegtWann), pEntity.AngelegtWann)
      End If
    End With

    Return dicParams
  End Function

  ''' <summary>
  ''' Elimina un registro de la base de datos
  ''' </summary>
  ''' <param name="pintRecordNr">El registro que se quiere borrar</param>
  ''' <param name="prefstrErrMsg">En caso de error, contiene el mensaje de error, de lo contrario string vacío</param>
  Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
    ' Cleared first so an empty message always means success.
    prefstrErrMsg = ""

    Try
      Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) &
          " where ([RecordNr] = @RecordNr" & If((pintRecordNr = 0), " or [RecordNr] is null)", ")")

      Dim dicParams As New Dictionary(Of String, Object)
      dicParams.Add(NameOf(VelvelorFirma.RecordNr), pintRecordNr)

      DA.DBNonQuery(DBName, strSQL, dicParams)

    Catch ex As Exception
      ' Exceptions never leave these methods; callers have to check prefstrErrMsg to detect
      ' failure.
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try
  End Sub

  ''' <summary>
  ''' Obtiene una instancia de la clase de la base de datos
  ''' </summary>
  ''' <param name="pintRecordNr">El registro que se va a obtener</param>
  ''' <param name="prefstrErrMsg">En caso de un error, contiene el mensaje de error, de lo contrario tiene string vacío</param>
  ''' <returns>La instancia pedida o null</returns>
  Public Overloads Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As VelvelorFirma
    Dim row As VelvelorFirma = Nothing
    prefstrErrMsg = ""

    Try
      ' Same 0-or-null rule as Delete and Update. The condition must use TableAlias because the
      ' select names the table by its alias.
      Dim strSQLAdd As String = "where (" & TableAlias & ".[RecordNr] = @RecordNr" & If((pintRecordNr = 0), " or " & TableAlias & ".[RecordNr] is null)", ")")

      Dim dicParams As New Dictionary(Of String, Object)
      dicParams.Add(NameOf(VelvelorFirma.RecordNr), pintRecordNr)

      ' GetList writes its own error message into prefstrErrMsg; on failure lst is empty and
      ' Nothing is returned.
      Dim lst = GetList(strSQLAdd, dicParams, prefstrErrMsg)

      ' Only the first row is returned when several match, which happens with RecordNr 0.
      If lst.Count > 0 Then
        row = lst(0)
      End If

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try

    Return row
  End Function

  ''' <summary>
  ''' Obtiene una lista de la clase según el texto SQL que se proporciona y el diccionario de parámetros
  ''' </summary>
  ''' <param name="pstrAddSQL">Información adicional de texto SQL, como la cláusula WHERE y / o ORDERBY. Puede ser string vacío</param>
  ''' <param name="pdicParams">Los parámetros, puede ser null</param>
  ''' <param name="prefstrErrMsg">En caso de error, contiene el mensaje de error, de lo contrario contiene string vacío</param>
  ''' <returns>La lista deseada o una lista vacía</returns>
  Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of VelvelorFirma)
    Dim lst As New List(Of VelvelorFirma)
    Dim strSQL As String

    prefstrErrMsg = ""

    Try
      ' pstrAddSQL follows the from clause after one space, so conditions in it must name
      ' columns through TableAlias.
      strSQL = SQLSelectString & " " & pstrAddSQL

      ' On any failure the list built so far is discarded; the caller gets an empty list and a
      ' non-empty prefstrErrMsg. OfType drops any result that is not a VelvelorFirma.
      lst = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of VelvelorFirma).ToList
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try

    Return lst
  End Function

  ''' <summary>
  ''' Obtiene una lista de la clase
  ''' </summary>
  ''' <returns>La lista deseada o una lista vacía</returns>
  Public Function GetList(ByRef prefstrErrMsg As String) As List(Of VelvelorFirma)
    Return GetList("", Nothing, prefstrErrMsg)
  End Function

  ''' <summary>
  ''' Inserta un nuevo registro en la base de datos
  ''' </summary>
  ''' <param name="pEntity">La instancia de la clase que se va a insertar</param>
  ''' <param name="prefstrErrMsg">En caso de un error, contiene el mensaje de error, de lo contrario string vacío</param>
  Public Sub Insert(pEntity As VelvelorFirma, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""

    Try
      Dim strSQL As String = SQLInsertString
      ' Insert and parameters are built under the same PropertiesFilter, so their names line up.
      Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

      DA.DBNonQuery(DBName, strSQL, dicParams)
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try
  End Sub

  ''' <summary>
  ''' Actualiza un registro en la base de datos
  ''' </summary>
  ''' <param name="pEntity">El registro actualizado</param>
  ''' <param name="prefstrErrMsg">En caso de un error, contiene el mensaje de error, de lo contrario string vacío</param>
  Public Sub Update(pEntity As VelvelorFirma, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""

    Try
      Dim strSQL As String = SQLUpdateString

      ' A RecordNr of 0 also matches rows whose RecordNr is null. @RecordNr is filled from
      ' CreateParamsDictFromEntity, so RecordNr must be in PropertiesFilter, or the filter must
      ' be empty. The set list also rewrites RecordNr with its own value.
      strSQL = strSQL & " where ([RecordNr] = @RecordNr" & If((pEntity.RecordNr = 0), " or [RecordNr] is null)", ")")
      Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

      DA.DBNonQuery(DBName, strSQL, dicParams)
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try
  End Sub

#End Region

End Class
