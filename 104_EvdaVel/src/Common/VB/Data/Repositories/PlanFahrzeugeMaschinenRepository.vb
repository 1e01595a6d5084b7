' Reads and writes rows of the Fahrzeuge_Maschinen table in the Plan database through a DataAccess
' instance, turning each row into a PlanFahrzeugeMaschinen entity and each entity back into named
' parameters. The insert, select and update statements are built on first use from the shared
' column mapping and cached per instance. When PropertiesFilter is non-empty, they are narrowed to
' the names it holds, and any change to that filter clears the caches. Select columns are renamed
' with the TableAlias prefix, and the row reader looks fields up by that same prefixed name, so
' the two must stay in step. Public methods catch exceptions and report them through a ByRef
' message, which is empty on success.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Data
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories

    ''' <summary>
    ''' Each instance keeps its own filter and SQL caches, while the column mapping and the table
    ''' names are shared by all instances.
    ''' </summary>
    Public Class PlanFahrzeugeMaschinenRepository

        ''' <summary>
        ''' Filled on the first read of DBColumnMapping and then reused by every instance for the
        ''' life of the process.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        ''' <summary>
        ''' Set once in the constructor. Every query and command runs through this object, together
        ''' with DBName.
        ''' </summary>
        Private _DA As DataAccess

        ''' <summary>
        ''' An empty collection means all mapped properties take part. Otherwise only the mapping
        ''' keys listed here are selected, inserted, updated and turned into parameters. Matching is
        ''' exact, so a name in a different case is ignored.
        ''' </summary>
        Private ReadOnly _PropertiesFilter As ObservableCollection(Of String) = New ObservableCollection(Of String)

        Private ReadOnly Property DA As DataAccess
            Get
                Return Me._DA
            End Get
        End Property

        ''' <summary>
        ''' Keys are the entity property names, and they also serve as parameter and alias names.
        ''' Values are the column names. Every pair currently has the same text on both sides, and
        ''' the order of the Add calls fixes the column order in the generated SQL.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("FM_Index", "FM_Index")
                        .Add("Bezeichnung", "Bezeichnung")
                        .Add("FahrerNummer", "FahrerNummer")
                        .Add("TomTomID", "TomTomID")
                        .Add("Anzeigen", "Anzeigen")
                        .Add("Nummer", "Nummer")
                        .Add("Notizen", "Notizen")
                        .Add("Defekt", "Defekt")
                        .Add("Erinnerung", "Erinnerung")
                        .Add("BildPfad", "BildPfad")
                        .Add("Anschaffungsdatum", "Anschaffungsdatum")
                        .Add("SerienNr", "SerienNr")
                        .Add("BezugsQuelle", "BezugsQuelle")
                        .Add("GarantieEnde", "GarantieEnde")
                        .Add("Zubehör", "Zubehör")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "Plan"
            End Get
        End Property

        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim lstrSQL As StringBuilder = New StringBuilder
                    Dim ldicDBColumnMapping As Dictionary(Of String, String) = New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        ' The same filter test appears in CreateParamsDictFromEntity, so every
                        ' placeholder written here gets a parameter of the same name.
                        If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key)) Then
                            ldicDBColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    ' Values and Keys come from one dictionary, so the column list and the
                    ' placeholder list stay in the same order, position by position.
                    Dim lvarDBColumns As List(Of String) = ldicDBColumnMapping.Values.ToList
                    Dim lvarEntityProps As List(Of String) = ldicDBColumnMapping.Keys.ToList
                    ' The physical table name is resolved by DataAccess from the database key and
                    ' the logical table name.
                    lstrSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    lstrSQL.Append(" ([" & String.Join("], [", lvarDBColumns) & "])")
                    lstrSQL.Append(" values (@" & String.Join(", @", lvarEntityProps) & ")")
                    _SQLInsertString = lstrSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private _SQLSelectString As String = ""
        ''' <summary>
        ''' Each selected column is renamed to the alias followed by the property name, for example
        ''' "PlanFahrze.[Bezeichnung] as [PlanFahrzeBezeichnung]". CreateEntityFromDataReader
        ''' depends on exactly that naming.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim lstrSQL As StringBuilder = New StringBuilder
                    Dim ldicDBColumnMapping As Dictionary(Of String, String) = New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key)) Then
                            ldicDBColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    lstrSQL.Append("select ")
                    For Each kvp As KeyValuePair(Of String, String) In ldicDBColumnMapping
                        lstrSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Drops the ", " left behind by the last column before the from clause is
                    ' appended.
                    lstrSQL.Remove(lstrSQL.Length - 2, 2)
                    lstrSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = lstrSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim lstrSQL As StringBuilder = New StringBuilder
                    Dim ldicDBColumnMapping As Dictionary(Of String, String) = New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key)) Then
                            ldicDBColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    lstrSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In ldicDBColumnMapping
                        lstrSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    lstrSQL.Remove(lstrSQL.Length - 2, 2)
                    _SQLUpdateString = lstrSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Joins the first six characters of each name: "Plan" is shorter than six, so Left keeps
        ''' it whole, and "Fahrzeuge_Maschinen" gives "Fahrze", which makes "PlanFahrze". Callers
        ''' that add conditions to GetList must qualify columns with this alias.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(PlanFahrzeugeMaschinenRepository.DBName, 6) & Left(PlanFahrzeugeMaschinenRepository.TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Fahrzeuge_Maschinen"
            End Get
        End Property

        ''' <summary>
        ''' Clears all three cached statements so the next read of each property rebuilds it against
        ''' the current filter contents.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        ''' <summary>
        ''' Removing the handler before adding it keeps the filter collection at a single
        ''' subscription to the cache reset.
        ''' </summary>
        Public Sub New(pDA As DataAccess)
            Me._DA = pDA
            RemoveHandler _PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler _PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Works with any reader whose columns use the alias-prefixed names. A property is set only
        ''' when its column is present, so rows read under a filter keep the entity's default values
        ''' for the other properties.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As PlanFahrzeugeMaschinen
            Dim lngVisibleFieldsCount As Integer = pDataReader.FieldCount - 1
            ' Creates an array with FieldCount elements (upper bound FieldCount - 1) and uses only
            ' the index of each element to collect the reader's column names in order. A reader
            ' with no columns gives an empty list.
            Dim lvarVisibleFieldNames As List(Of String) = New Integer(lngVisibleFieldsCount) {}.Select(Function(zero As Integer, index As Integer) pDataReader.GetName(index)).ToList

            Dim lngPos As Integer

            Dim lobjFMI As New PlanFahrzeugeMaschinen
            With lobjFMI
                ' An IndexOf of -1 means the column was not selected, and the property is skipped.
                ' The conversion is left to the shared DataAccess helpers.
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "FM_Index")
                If lngPos >= 0 Then
                    .FM_Index = DataAccess.CInt(pDataReader.Item(lngPos))
                End If

                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "Bezeichnung")
                If lngPos >= 0 Then
                    .Bezeichnung = DataAccess.CStr(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "FahrerNummer")
                If lngPos >= 0 Then
                    .FahrerNummer = DataAccess.CStr(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "TomTomID")
                If lngPos >= 0 Then
                    .TomTomID = DataAccess.CStr(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "Anzeigen")
                If lngPos >= 0 Then
                    .Anzeigen = DataAccess.CBool(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "Nummer")
                If lngPos >= 0 Then
                    .Nummer = DataAccess.CInt(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "Notizen")
                If lngPos >= 0 Then
                    .Notizen = DataAccess.CStr(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "Defekt")
                If lngPos >= 0 Then
                    .Defekt = DataAccess.CBool(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "Erinnerung")
                If lngPos >= 0 Then
                    .Erinnerung = DataAccess.CDate(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "BildPfad")
                If lngPos >= 0 Then
                    .BildPfad = DataAccess.CStr(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "Anschaffungsdatum")
                If lngPos >= 0 Then
                    .Anschaffungsdatum = DataAccess.CDate(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "SerienNr")
                If lngPos >= 0 Then
                    .SerienNr = DataAccess.CStr(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "BezugsQuelle")
                If lngPos >= 0 Then
                    .BezugsQuelle = DataAccess.CStr(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "GarantieEnde")
                If lngPos >= 0 Then
                    .GarantieEnde = DataAccess.CDate(pDataReader.Item(lngPos))
                End If
                lngPos = lvarVisibleFieldNames.IndexOf(TableAlias & "Zubehör")
                If lngPos >= 0 Then
                    .Zubehör = DataAccess.CStr(pDataReader.Item(lngPos))
                End If
            End With

            Return lobjFMI
        End Function

        ''' <summary>
        ''' The dictionary keys double as the @-parameter names in the generated insert and update
        ''' statements. The filter test matches the one used when building those statements, so
        ''' parameters and placeholders line up.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As PlanFahrzeugeMaschinen) As Dictionary(Of String, Object)
            Dim ldicParams As New Dictionary(Of String, Object)
            With ldicParams
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("FM_Index")) Then
                    .Add("FM_Index", pEntity.FM_Index)
                End If

                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Bezeichnung")) Then
                    .Add("Bezeichnung", pEntity.Bezeichnung)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("FahrerNummer")) Then
                    .Add("FahrerNummer", pEntity.FahrerNummer)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("TomTomID")) Then
                    .Add("TomTomID", pEntity.TomTomID)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Anzeigen")) Then
                    .Add("Anzeigen", pEntity.Anzeigen)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Nummer")) Then
                    .Add("Nummer", pEntity.Nummer)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Notizen")) Then
                    .Add("Notizen", pEntity.Notizen)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Defekt")) Then
                    .Add("Defekt", pEntity.Defekt)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Erinnerung")) Then
                    .Add("Erinnerung", pEntity.Erinnerung)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BildPfad")) Then
                    .Add("BildPfad", pEntity.BildPfad)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Anschaffungsdatum")) Then
                    .Add("Anschaffungsdatum", pEntity.Anschaffungsdatum)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("SerienNr")) Then
                    .Add("SerienNr", pEntity.SerienNr)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BezugsQuelle")) Then
                    .Add("BezugsQuelle", pEntity.BezugsQuelle)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("GarantieEnde")) Then
                    .Add("GarantieEnde", pEntity.GarantieEnde)
                End If
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Zubehör")) Then
                    .Add("Zubehör", pEntity.Zubehör)
                End If
            End With
            Return ldicParams
        End Function

        Public Sub Delete(pintFM_Index As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' The filter plays no part here: the statement always targets the FM_Index column.
                Dim lstrSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where ([FM_Index] = @FM_Index" & If(pintFM_Index = 0, " or [FM_Index] is null)", ")")
                Dim ldicParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                ldicParams.Add("FM_Index", pintFM_Index)
                Me.DA.DBNonQuery(DBName, lstrSQL, ldicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first matching row, or Nothing if there is no match or an error occurs. As
        ''' in Delete, an index of 0 also matches rows whose FM_Index is null.
        ''' </summary>
        Public Function GetByFM_Index(pintFM_Index As Integer, ByRef prefstrErrMsg As String) As PlanFahrzeugeMaschinen
            Dim lobjFM_Index As PlanFahrzeugeMaschinen = Nothing

            prefstrErrMsg = ""
            Try
                ' The column is qualified with the alias, because GetList appends this text
                ' directly after the aliased from clause.
                Dim lstrCond As String = "where (" & TableAlias & ".[FM_Index] = @FM_Index" & If(pintFM_Index = 0, " or " & TableAlias & ".[FM_Index] is null)", ")")
                Dim ldicParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                ldicParams.Add("FM_Index", pintFM_Index)
                ' GetList catches its own exceptions and passes the message back through
                ' prefstrErrMsg, so a failure shows up here as an empty list plus that message.
                Dim llstFMI As List(Of PlanFahrzeugeMaschinen) = GetList(lstrCond, ldicParams, prefstrErrMsg)
                If llstFMI.Count > 0 Then
                    lobjFM_Index = llstFMI(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lobjFM_Index
        End Function

        ''' <summary>
        ''' Adds pstrAddSQL to the cached select after a single space, so it is expected to be a
        ''' where or order clause written against TableAlias. Returns an empty list whenever an
        ''' exception is caught.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of PlanFahrzeugeMaschinen)
            Dim lresult As New List(Of PlanFahrzeugeMaschinen)

            prefstrErrMsg = ""
            Try
                Dim lstrSQL As String = Me.SQLSelectString & " " & pstrAddSQL
                ' DataAccess calls CreateEntityFromDataReader once for each row, and OfType keeps
                ' only the items that are PlanFahrzeugeMaschinen entities.
                lresult = Me.DA.DBSelect(DBName, lstrSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of PlanFahrzeugeMaschinen)().ToList()
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lresult
        End Function

        ''' <summary>
        ''' Selects every row, with no condition and no parameters, limited to the filtered columns.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of PlanFahrzeugeMaschinen)
            Dim lresult As List(Of PlanFahrzeugeMaschinen) = Me.GetList("", Nothing, prefstrErrMsg)

            Return lresult
        End Function

        ''' <summary>
        ''' FM_Index is sent as an ordinary value when the filter includes it, just like every other
        ''' mapped property.
        ''' </summary>
        Public Sub Insert(pEntity As PlanFahrzeugeMaschinen, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim lstrSQL As String = Me.SQLInsertString
                Dim ldicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
                Me.DA.DBNonQuery(DBName, lstrSQL, ldicParams)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Only the filtered columns are written, and columns outside the filter keep their stored
        ''' values. Index 0 updates every row whose FM_Index is 0 or null.
        ''' </summary>
        Public Sub Update(pEntity As PlanFahrzeugeMaschinen, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim lstrSQL As String = Me.SQLUpdateString
                ' Index 0 also matches rows whose FM_Index is null. The clause reads @FM_Index, so
                ' that parameter is added below when the filter leaves it out of the dictionary
                ' that CreateParamsDictFromEntity returns.
                lstrSQL = lstrSQL & " where ([FM_Index] = @FM_Index" & If(pEntity.FM_Index = 0, " or [FM_Index] is null)", ")")
                Dim ldicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
                If Not ldicParams.ContainsKey("FM_Index") Then
                    ldicParams.Add("FM_Index", pEntity.FM_Index)
                End If
                ' The statement runs in the Plan database with the merged parameters, and any
                ' exception becomes the ByRef message.
                Me.DA.DBNonQuery(DBName, lstrSQL, ldicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
    End Class
End Namespace
