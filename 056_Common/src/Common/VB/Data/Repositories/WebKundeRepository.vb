' Provides database access for customer records in the Kunden table, mapping each row to a
' WebKunde entity and back. A shared mapping of entity property names to column names drives the
' generated SQL: the insert, select and update statements are built from it on first use and
' cached per instance. PropertiesFilter narrows which columns take part, and any change to it
' clears the cached statements. Every read goes through the private GetList, which appends a where
' clause to the cached select and converts each row with CreateEntityFromDataReader. Errors are
' caught and returned through the ByRef error-message argument instead of being thrown.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Data
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports System.Text
Imports LIC_Transmit_Interfaces.Interfaces

Namespace Common.VB.Data.Repositories

    Public Class WebKundeRepository

        #Region "Fields Private"

        ''' <summary>
        ''' Created once in the constructor for SQL Server with the caller's connection string;
        ''' Delete also passes that connection string on to the dependent repositories.
        ''' </summary>
        Private _DA as DataAccess
        ''' <summary>
        ''' Empty means all mapped columns take part. Otherwise only the listed property names are
        ''' read, written and passed as parameters.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)
        ''' <summary>
        ''' Cached generated statements. An empty string means the statement must be rebuilt, which
        ''' happens on first use and after every PropertiesFilter change.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""
        ''' <summary>
        ''' Shared by all instances and built lazily by DBColumnMapping. Keys are entity property
        ''' names, used for SQL parameters and select aliases; values are the table column names.
        ''' </summary>
        Private Shared _DBColumnMapping as Dictionary(Of String, String) = Nothing

        #End Region 'Fields Private

        #Region "Properties"

        Private ReadOnly Property DA as DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' The first caller builds the dictionary. CompareExchange stores it only if the field is
        ''' still Nothing, so when threads race each may build a copy, but all of them return the
        ''' single instance that was stored first.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    Dim dicMapping As New Dictionary(Of String, String)
                    With dicMapping
                        .Add("ID_Kunde", "ID_Kunde")
                        .Add("KundeNr", "KundeNr")
                        .Add("Name1", "Name1")
                        .Add("Name2", "Name2")
                        .Add("Name3", "Name3")
                        .Add("Name4", "Name4")
                        .Add("Strasse", "Strasse")
                        .Add("KundeGUID", "KundeGUID")
                        .Add("PLZ", "PLZ")
                        .Add("Ort", "Ort")
                        .Add("EMailAdresse", "EMailAdresse")
                        .Add("Bemerkung", "Bemerkung")
                        .Add("SetupBerechtigung", "SetupBerechtigung")
                        .Add("IstSQLServer", "IstSQLServer")
                        .Add("ErmittlungsPhaseAblaufDatum", "ErmittlungsPhaseAblaufDatum")
                        .Add("IstSchule", "IstSchule")
                        .Add("LizenzAlarm", "LizenzAlarm")
                        .Add("BearbeitetVon", "BearbeitetVon")
                        .Add("BearbeitetAm", "BearbeitetAm")
                        .Add("RegistriertAm", "RegistriertAm")
                        .Add("AblaufDatum", "AblaufDatum")
                        .Add("AblaufDatumKunde", "AblaufDatumKunde")
                        .Add("KundeLfdNr", "KundeLfdNr")
                        .Add("MailAnKBGesendetAm", "MailAnKBGesendetAm")
                        .Add("MailAnKundeGesendetAm", "MailAnKundeGesendetAm")
                        .Add("HatInteresseArchivDMS", "HatInteresseArchivDMS")
                    End With
                    ' Only the first completed build is kept; a dictionary built by a losing
                    ' thread is discarded.
                    System.Threading.Interlocked.CompareExchange(_DBColumnMapping, dicMapping, Nothing)
                End If
                Return _DBColumnMapping
            End Get
        End Property

        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private ReadOnly Property SQLInsertString() As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicFields As New Dictionary(Of String, String)
                    For Each fld In WebKundeRepository.DBColumnMapping
                        ' This filter test is identical in CreateParamsDictFromEntity, so every
                        ' placeholder in the statement has a matching parameter.
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(fld.Key) Then
                            dicFields.Add(fld.Key, fld.Value)
                        End If
                    Next
                    ' Remove Primary Key
                    dicFields.Remove("ID_Kunde")
                    ' Values and Keys of one Dictionary enumerate in the same order, so the n-th
                    ' column lines up with the n-th @parameter.
                    Dim lstDBColumNames As List(Of String) = dicFields.Values.ToList
                    Dim lstDBParams As List(Of String) = dicFields.Keys.ToList

                    ' Insertstring
                    strSQL.Append("insert into " & WebKundeRepository.TableName)
                    strSQL.Append(" ([" & String.Join("], [", lstDBColumNames) & "])")
                    strSQL.Append(" values (@" & String.Join(", @", lstDBParams) & ")")
                    Me._SQLInsertString = strSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Builds and caches the select statement without a where clause; GetList appends the
        ''' condition. Each column is aliased as TableAlias plus the property name, for example
        ''' "WebKunden.[Name1] as [WebKundenName1]", which is the name CreateEntityFromDataReader
        ''' looks for.
        ''' </summary>
        Private ReadOnly Property SQLSelectString() As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicFields As New Dictionary(Of String, String)
                    For Each fld In WebKundeRepository.DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(fld.Key) Then
                            dicFields.Add(fld.Key, fld.Value)
                        End If
                    Next

                    ' Selectstring
                    strSQL.Append("select ")
                    For Each fld In dicFields
                        strSQL.Append(WebKundeRepository.TableAlias & ".[" & fld.Value & "] as [" & WebKundeRepository.TableAlias & fld.Key & "], ")
                    Next
                    ' Removes the trailing ", " left by the last column before the from clause is
                    ' appended.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    strSQL.Append(" from " & WebKundeRepository.TableName & " as " & WebKundeRepository.TableAlias)
                    Me._SQLSelectString = strSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString() As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicFields As New Dictionary(Of String, String)
                    For Each fld In WebKundeRepository.DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(fld.Key) Then
                            dicFields.Add(fld.Key, fld.Value)
                        End If
                    Next

                    ' Remove Primary Key
                    dicFields.Remove("ID_Kunde")

                    ' Updatestring
                    strSQL.Append("update " & WebKundeRepository.TableName & " set ")
                    For Each fld In dicFields
                        strSQL.Append("[" & fld.Value & "]=@" & fld.Key & ", ")
                    Next
                    ' Removes the trailing ", " after the last assignment.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    Me._SQLUpdateString = strSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Prefix for the select alias and for the column aliases; GetList callers must qualify
        ''' columns in their where clauses with it.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias() As String
            Get
                Return "WebKunden"
            End Get
        End Property

        Public Shared ReadOnly Property TableName() As String
            Get
                Return "Kunden"
            End Get
        End Property

        #End Region 'Properties

        #Region "Constructor"

        ''' <summary>
        ''' The connection string is also what Delete hands to the repositories that remove
        ''' dependent rows.
        ''' </summary>
        Public Sub New(pstrConnectionString As String)

            Me._DA = New DataAccess() With {.DBType = DataAccess.EnumDBType.SQL, .ConnectionString = pstrConnectionString}

            ' Removing before adding guarantees at most one subscription, so the handler runs once
            ' per change.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

        End Sub

        #End Region 'Constructor

        #Region "Methods Private"

        ''' <summary>
        ''' Clearing all three caches makes the next use of each statement rebuild it with the new
        ''' filter. Without this, statements built for the old filter would no longer match the
        ''' parameters from CreateParamsDictFromEntity.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            Me._SQLInsertString = String.Empty
            Me._SQLSelectString = String.Empty
            Me._SQLUpdateString = String.Empty
        End Sub

        #End Region 'Methods Private

        #Region "Methods Friend"

        ''' <summary>
        ''' Shared, so it can serve as the row-conversion delegate passed to DataAccess.DBSelect.
        ''' Columns are located by their aliased names (TableAlias plus property name). A property
        ''' whose column is missing from the result, for example because PropertiesFilter excluded
        ''' it, keeps the value the new WebKunde starts with.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As WebKunde
            ' The column names are read once per row so that each property lookup below is a list
            ' search and never fails on a missing column.
            Dim lstColNames = (From i In Enumerable.Range(0, pDataReader.FieldCount)
                                Select pDataReader.GetName(i)).ToList
            Dim idx As Integer

            Dim _WebKunde = New WebKunde
            With _WebKunde
                ' IndexOf returns -1 when the column is absent, and the idx >= 0 test then skips
                ' that property.
                idx = lstColNames.IndexOf(TableAlias & "ID_Kunde")
                If idx >= 0 Then .ID_Kunde = DataAccess.CInt(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "KundeNr")
                If idx >= 0 Then .KundeNr = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "Name1")
                If idx >= 0 Then .Name1 = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "Name2")
                If idx >= 0 Then .Name2 = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "Name3")
                If idx >= 0 Then .Name3 = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "Name4")
                If idx >= 0 Then .Name4 = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "Strasse")
                If idx >= 0 Then .Strasse = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "KundeGUID")
                If idx >= 0 Then .KundeGUID = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "PLZ")
                If idx >= 0 Then .PLZ = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "Ort")
                If idx >= 0 Then .Ort = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "EMailAdresse")
                If idx >= 0 Then .EMailAdresse = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "Bemerkung")
                If idx >= 0 Then .Bemerkung = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "SetupBerechtigung")
                If idx >= 0 Then .SetupBerechtigung = DataAccess.CBool(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "IstSQLServer")
                If idx >= 0 Then .IstSQLServer = DataAccess.CBool(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "ErmittlungsPhaseAblaufDatum")
                If idx >= 0 Then .ErmittlungsPhaseAblaufDatum = DataAccess.CDate(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "IstSchule")
                If idx >= 0 Then .IstSchule = DataAccess.CBool(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "LizenzAlarm")
                If idx >= 0 Then .LizenzAlarm = DataAccess.CBool(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "BearbeitetVon")
                If idx >= 0 Then .BearbeitetVon = DataAccess.CStr(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "BearbeitetAm")
                If idx >= 0 Then .BearbeitetAm = DataAccess.CDate(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "RegistriertAm")
                If idx >= 0 Then .RegistriertAm = DataAccess.CDate(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "AblaufDatum")
                If idx >= 0 Then .AblaufDatum = DataAccess.CDate(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "AblaufDatumKunde")
                If idx >= 0 Then .AblaufDatumKunde = DataAccess.CDate(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "KundeLfdNr")
                If idx >= 0 Then .KundeLfdNr = DataAccess.CInt(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "MailAnKBGesendetAm")
                If idx >= 0 Then .MailAnKBGesendetAm = DataAccess.CDate(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "MailAnKundeGesendetAm")
                If idx >= 0 Then .MailAnKundeGesendetAm = DataAccess.CDate(pDataReader.Item(idx))
                idx = lstColNames.IndexOf(TableAlias & "HatInteresseArchivDMS")
                If idx >= 0 Then .HatInteresseArchivDMS = DataAccess.CBool(pDataReader.Item(idx))
            End With
            Return _WebKunde
        End Function

        #End Region 'Methods Friend

        #Region "Methods Public"

        Private Function CreateParamsDictFromEntity(pEntity As WebKunde) As Dictionary(Of String, Object)
            Dim dic As New Dictionary(Of String, Object)
            With dic
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ID_Kunde") Then .Add("ID_Kunde", pEntity.ID_Kunde)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundeNr") Then .Add("KundeNr", pEntity.KundeNr)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Name1") Then .Add("Name1", pEntity.Name1)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Name2") Then .Add("Name2", pEntity.Name2)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Name3") Then .Add("Name3", pEntity.Name3)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Name4") Then .Add("Name4", pEntity.Name4)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Strasse") Then .Add("Strasse", pEntity.Strasse)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundeGUID") Then .Add("KundeGUID", pEntity.KundeGUID)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("PLZ") Then .Add("PLZ", pEntity.PLZ)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Ort") Then .Add("Ort", pEntity.Ort)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("EMailAdresse") Then .Add("EMailAdresse", pEntity.EMailAdresse)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Bemerkung") Then .Add("Bemerkung", pEntity.Bemerkung)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("SetupBerechtigung") Then .Add("SetupBerechtigung", pEntity.SetupBerechtigung)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("IstSQLServer") Then .Add("IstSQLServer", pEntity.IstSQLServer)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ErmittlungsPhaseAblaufDatum") Then .Add("ErmittlungsPhaseAblaufDatum", pEntity.ErmittlungsPhaseAblaufDatum)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("IstSchule") Then .Add("IstSchule", pEntity.IstSchule)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("LizenzAlarm") Then .Add("LizenzAlarm", pEntity.LizenzAlarm)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BearbeitetVon") Then .Add("BearbeitetVon", pEntity.BearbeitetVon)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BearbeitetAm") Then .Add("BearbeitetAm", pEntity.BearbeitetAm)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RegistriertAm") Then .Add("RegistriertAm", pEntity.RegistriertAm)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AblaufDatum") Then .Add("AblaufDatum", pEntity.AblaufDatum)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AblaufDatumKunde") Then .Add("AblaufDatumKunde", pEntity.AblaufDatumKunde)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundeLfdNr") Then .Add("KundeLfdNr", pEntity.KundeLfdNr)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("MailAnKBGesendetAm") Then .Add("MailAnKBGesendetAm", pEntity.MailAnKBGesendetAm)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("MailAnKundeGesendetAm") Then .Add("MailAnKundeGesendetAm", pEntity.MailAnKundeGesendetAm)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("HatInteresseArchivDMS") Then .Add("HatInteresseArchivDMS", pEntity.HatInteresseArchivDMS)
            End With
            Return dic
        End Function

        ''' <summary>
        ''' Looks up the customer's KundeGUID, deletes the dependent program and module license rows
        ''' by that GUID, and only then deletes the customer row itself. Each step runs only if the
        ''' one before it reported no error in prefstrErrMsg.
        ''' </summary>
        Public Sub Delete(pintID_Kunde As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = ""
                strSQL = "select [KundeGUID] from " & TableName & " where [ID_Kunde] = @ID_Kunde"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("ID_Kunde", pintID_Kunde)
                Dim strKundeGUID As String = DataAccess.CStr(Me.DA.DBScalar(String.Empty, strSQL, dicParams))
                ' If no row has this ID, or its KundeGUID is empty, nothing is deleted and the
                ' error message stays empty.
                If String.IsNullOrEmpty(strKundeGUID) Then Exit Sub

                ' Weitere Löschabfragen
                Dim rep_ProgrammemD = New WebProgrammRepository(Me.DA.ConnectionString)
                rep_ProgrammemD.DeleteByKundeGUID(strKundeGUID, prefstrErrMsg)
                ' The dependent repository reports failure through the shared error-message
                ' argument. A non-empty message stops the sequence, so the customer row stays in
                ' place.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

                Dim rep_ModulLizenzD = New WebModulLizenzRepository(Me.DA.ConnectionString)
                rep_ModulLizenzD.DeleteByKundeGUID(strKundeGUID, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

                ' Kunde löschen
                strSQL = "delete from " & TableName & " where [ID_Kunde] = @ID_Kunde"
                ' The parameter dictionary is reused for the final statement, so it is cleared and
                ' refilled with the single key.
                dicParams.Clear()
                dicParams.Add("ID_Kunde", pintID_Kunde)
                Me.DA.DBNonQuery(String.Empty, strSQL, dicParams)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first matching customer, or Nothing when no row matches or an error occurs;
        ''' the error message tells these two cases apart.
        ''' </summary>
        Public Function GetByID_Kunde(pintID_Kunde As Integer, ByRef prefstrErrMsg As String) As WebKunde
            Dim res As WebKunde = Nothing
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "where " & WebKundeRepository.TableAlias & ".[ID_Kunde] = @ID_Kunde"
                Dim dic As New Dictionary(Of String, Object)
                dic.Add("ID_Kunde", pintID_Kunde)
                ' GetList handles its own exceptions and returns an empty list with the message
                ' set, so lst is never Nothing here.
                Dim lst As List(Of WebKunde) = GetList(strSQL, dic, prefstrErrMsg)
                If lst.Count > 0 Then res = lst(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return res
        End Function

        Public Function GetByKundeGUID(pstrKundeGUID As String, ByRef prefstrErrMsg As String) As WebKunde
            Dim res As WebKunde = Nothing
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "where (" & WebKundeRepository.TableAlias & ".[KundeGUID] = @KundeGUID" & If(String.IsNullOrEmpty(pstrKundeGUID), " or " & WebKundeRepository.TableAlias & ".[KundeGUID] is null)", ")")
                Dim dic As New Dictionary(Of String, Object)
                dic.Add("KundeGUID", pstrKundeGUID)
                Dim lst As List(Of WebKunde) = GetList(strSQL, dic, prefstrErrMsg)
                If lst.Count > 0 Then res = lst(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Both conditions use the same null-tolerant pattern. An empty KundeNr also allows a NULL
        ''' KundeNr, and a KundeLfdNr of 0 also allows a NULL KundeLfdNr. For ("", 0) both bracketed
        ''' conditions carry an "or ... is null" branch and are joined with "and".
        ''' </summary>
        Public Function GetByKundeNrKundeLfdNr(pstrKundeNr As String, pintKundeLfdNr As Integer, ByRef prefstrErrMsg As String) As WebKunde
            Dim res As WebKunde = Nothing
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "where (" & WebKundeRepository.TableAlias & ".[KundeNr] = @KundeNr" & If(String.IsNullOrEmpty(pstrKundeNr), " or " & WebKundeRepository.TableAlias & ".[KundeNr] is null)", ")")
                strSQL &= " and (" & WebKundeRepository.TableAlias & ".[KundeLfdNr] = @KundeLfdNr" & If(pintKundeLfdNr = 0, " or " & WebKundeRepository.TableAlias & ".[KundeLfdNr] is null)", ")")
                Dim dic As New Dictionary(Of String, Object)
                dic.Add("KundeNr", pstrKundeNr)
                dic.Add("KundeLfdNr", pintKundeLfdNr)
                Dim lst As List(Of WebKunde) = GetList(strSQL, dic, prefstrErrMsg)
                If lst.Count > 0 Then res = lst(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Matches on all four address parts joined with "and". Each empty argument also lets the
        ''' matching column be NULL, so an all-empty call matches rows whose four columns are all
        ''' empty strings or NULL. Only the first match is returned.
        ''' </summary>
        Public Function GetByName1StrassePLZOrt(pstrName1 As String, pstrStrasse As String, pstrPLZ As String, pstrOrt As String, ByRef prefstrErrMsg As String) As WebKunde
            Dim res As WebKunde = Nothing
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "where (" & WebKundeRepository.TableAlias & ".[Name1] = @Name1" & If(String.IsNullOrEmpty(pstrName1), " or " & WebKundeRepository.TableAlias & ".[Name1] is null)", ")")
                strSQL &= " and (" & WebKundeRepository.TableAlias & ".[Strasse] = @Strasse" & If(String.IsNullOrEmpty(pstrStrasse), " or " & WebKundeRepository.TableAlias & ".[Strasse] is null)", ")")
                strSQL &= " and (" & WebKundeRepository.TableAlias & ".[PLZ] = @PLZ" & If(String.IsNullOrEmpty(pstrPLZ), " or " & WebKundeRepository.TableAlias & ".[PLZ] is null)", ")")
                strSQL &= " and (" & WebKundeRepository.TableAlias & ".[Ort] = @Ort" & If(String.IsNullOrEmpty(pstrOrt), " or " & WebKundeRepository.TableAlias & ".[Ort] is null)", ")")
                Dim dic As New Dictionary(Of String, Object)
                dic.Add("Name1", pstrName1)
                dic.Add("Strasse", pstrStrasse)
                dic.Add("PLZ", pstrPLZ)
                dic.Add("Ort", pstrOrt)
                Dim lst As List(Of WebKunde) = GetList(strSQL, dic, prefstrErrMsg)
                If lst.Count > 0 Then res = lst(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Chooses the lookup from the customer number. With a non-empty KundeNr, for example
        ''' ("A1", 2, ...), only number and serial number are compared and the address arguments are
        ''' ignored. With an empty KundeNr the lookup uses name, street, postal code and city, and
        ''' pintKundeLfdNr is ignored.
        ''' </summary>
        Public Function GetByWDAdresse(pstrKundeNr As String, pintKundeLfdNr As Integer, pstrName1 As String, pstrPLZ As String, pstrStrasse As String, pstrOrt As String, ByRef prefstrErrMsg As String) As WebKunde
            Dim res As WebKunde = Nothing
            If String.IsNullOrEmpty(pstrKundeNr) Then
                res = GetByName1StrassePLZOrt(pstrName1, pstrStrasse, pstrPLZ, pstrOrt, prefstrErrMsg)
            Else
                res = GetByKundeNrKundeLfdNr(pstrKundeNr, pintKundeLfdNr, prefstrErrMsg)
            End If
            Return res
        End Function

        ''' <summary>
        ''' Every read runs through this method: the cached select, a space, then the caller's where
        ''' or order clause, with an empty string giving every row. Exceptions are turned into
        ''' prefstrErrMsg and an empty list.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of WebKunde)
            Dim lst As New List(Of WebKunde)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = Me.SQLSelectString & " " & pstrAddSQL
                ' Each row is converted by CreateEntityFromDataReader. OfType keeps only WebKunde
                ' results and produces the typed list.
                lst = DA.DBSelect(String.Empty, strSQL, pdicParams,
                                  New DataAccess.CreateEntityFromDataReaderDelegate(AddressOf CreateEntityFromDataReader), Nothing).OfType(Of WebKunde).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lst
        End Function

        ''' <summary>
        ''' An empty clause and no parameters return every customer row, limited to the columns
        ''' PropertiesFilter allows.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of WebKunde)
            Dim lst As List(Of WebKunde) = GetList("", Nothing, prefstrErrMsg)
            Return lst
        End Function

        ''' <summary>
        ''' Unlike the GetBy methods this returns all matches. An empty KundeNr also returns rows
        ''' with a NULL KundeNr.
        ''' </summary>
        Public Function GetListByKundeNr(pstrKundeNr As String, ByRef prefstrErrMsg As String) As List(Of WebKunde)
            Dim res As New List(Of WebKunde)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "where (" & WebKundeRepository.TableAlias & ".[KundeNr] = @KundeNr" & If(String.IsNullOrEmpty(pstrKundeNr), " or " & WebKundeRepository.TableAlias & ".[KundeNr] is null)", ")")
                Dim dic As New Dictionary(Of String, Object)
                dic.Add("KundeNr", pstrKundeNr)
                res = GetList(strSQL, dic, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Passing False also matches rows whose LizenzAlarm is NULL; passing True matches only
        ''' rows stored as true.
        ''' </summary>
        Public Function GetListByLizenzAlarm(pbolLizenzAlarm As Boolean, ByRef prefstrErrMsg As String) As List(Of WebKunde)
            Dim res As New List(Of WebKunde)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "where (" & WebKundeRepository.TableAlias & ".[LizenzAlarm] = @LizenzAlarm" & If(pbolLizenzAlarm = False, " or " & WebKundeRepository.TableAlias & ".[LizenzAlarm] is null)", ")")
                Dim dic As New Dictionary(Of String, Object)
                dic.Add("LizenzAlarm", pbolLizenzAlarm)
                res = GetList(strSQL, dic, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return res
        End Function

        ''' <summary>
        ''' A Nothing date adds the "is null" branch, so the filter is meant to find rows that have
        ''' no send date recorded. A concrete date is compared for equality only.
        ''' </summary>
        Public Function GetListByMailAnKBGesendetAm(pdatMailAnKBGesendetAm As Date?, ByRef prefstrErrMsg As String) As List(Of WebKunde)
            Dim res As New List(Of WebKunde)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "where (" & WebKundeRepository.TableAlias & ".[MailAnKBGesendetAm] = @MailAnKBGesendetAm" & If(pdatMailAnKBGesendetAm Is Nothing, " or " & WebKundeRepository.TableAlias & ".[MailAnKBGesendetAm] is null)", ")")
                Dim dic As New Dictionary(Of String, Object)
                dic.Add("MailAnKBGesendetAm", pdatMailAnKBGesendetAm)
                res = GetList(strSQL, dic, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Uses a fixed LIKE pattern with no parameters and sorts by KundeNr. The order clause
        ''' follows the where clause directly, which works because GetList only appends text after
        ''' the select.
        ''' </summary>
        Public Function GetListOfM9KundeNr(ByRef prefstrErrMsg As String) As List(Of WebKunde)
            Dim lst As New List(Of WebKunde)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = ""
                strSQL= "where (" & WebKundeRepository.TableAlias & ".[KundeNr] like 'M9%') ORDER BY " & WebKundeRepository.TableAlias & ".[KundeNr]"
                Dim lstNew = GetList(strSQL, Nothing, prefstrErrMsg)
                ' When nothing is found the new, empty list created above is returned.
                If lstNew.Count > 0 Then lst = lstNew
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lst
        End Function

        ''' <summary>
        ''' Each call assigns a new GUID to the entity before building the parameters, so the
        ''' caller's object carries the GUID that is written. ID_Kunde is left out of both the
        ''' statement and the parameters, so the database has to supply the key.
        ''' </summary>
        Public Sub Insert(ByVal pEntity As WebKunde, ByRef prefstrErrMsg As String)

            prefstrErrMsg = ""
            Try
                pEntity.KundeGUID = System.Guid.NewGuid.ToString
                Dim strSQL = Me.SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
                ' SQLInsertString has no @ID_Kunde placeholder, so this parameter is removed to
                ' keep the parameters matched to the placeholders.
                dicParams.Remove("ID_Kunde")
                Me.DA.DBNonQuery(String.Empty, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        ''' <summary>
        ''' Writes every filtered column of the row identified by pEntity.ID_Kunde. The where clause
        ''' is appended per call to the cached set part.
        ''' </summary>
        Public Sub Update(ByVal pEntity As WebKunde, ByRef prefstrErrMsg As String)

            prefstrErrMsg = ""
            Try
                Dim strSQL = Me.SQLUpdateString
                strSQL &= " where [ID_Kunde] = @ID_Kunde"
                Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
                ' Removing ID_Kunde and then adding it to a fresh dictionary means the key
                ' parameter is present for the where clause even when PropertiesFilter does not
                ' list ID_Kunde. Adding it straight to dicParams when the filter had already
                ' included it would raise a duplicate-key error.
                dicParams.Remove("ID_Kunde")
                Dim dicParams2 As New Dictionary(Of String, Object)
                dicParams.ToList.ForEach(Sub(kvp) dicParams2.Add(kvp.Key, kvp.Value))
                dicParams2.Add("ID_Kunde", pEntity.ID_Kunde)
                Me.DA.DBNonQuery(String.Empty, strSQL, dicParams2)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        #End Region 'Methods Public

    End Class

End Namespace
