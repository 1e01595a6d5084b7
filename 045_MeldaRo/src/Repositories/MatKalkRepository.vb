Imports System.Text
Imports Common.Classes
Imports MeldaRo.Entities

Namespace Repositories
    Public Class MatKalkRepository
        Implements Interfaces.IMatKalkRepository

        ''' <summary>
        ''' Set only by the constructor; every query goes through the DataAccess of this connection.
        ''' </summary>
        Private _DBConn As WDDBConnection

        Private ReadOnly Property DBConn As WDDBConnection
            Get
                Return _DBConn
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when no connection was passed, so any later call through DA fails and
        ''' ends up in the caller's Catch.
        ''' </summary>
        Private ReadOnly Property DA As DataAccess
            Get
                If Not IsNothing(DBConn) Then
                    Return DBConn.DataAccess
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Single ordered column list shared by all SQL builders. Adding a column here also needs
        ''' matching lines in CreateEntityFromDataReader and CreateParamsDictFromEntity.
        ''' </summary>
        Public Shared ReadOnly Property DBColumns() As List(Of String)
            Get
                Static _DBColumns As List(Of String) = Nothing

                If IsNothing(_DBColumns) Then
                    _DBColumns = New List(Of String)
                    With _DBColumns
                        .Add("Nummer")
                        .Add("Bezeichnung")
                        .Add("Gemeinkosten")
                        .Add("Gewinn")
                        .Add("DefaultMatgruppe")
                    End With
                End If

                Return _DBColumns
            End Get
        End Property


        Public Shared ReadOnly Property DBName() As String
            Get
                Return "Firmen"
            End Get
        End Property

        ''' <summary>
        ''' The Static cache is kept per repository instance, so the table name from this instance's
        ''' DA is resolved only once.
        ''' </summary>
        Private ReadOnly Property SQLInsertString As String
            Get
                Static _SQL As String = ""

                If String.IsNullOrEmpty(_SQL) Then
                    Dim sb As New StringBuilder
                    Dim columns As New List(Of String)

                    columns.AddRange(DBColumns)
                    Dim paramNames As New List(Of String)
                    ' Parameter names are the column names with spaces and hyphens turned into
                    ' underscores; none of the current columns contain either, so they match the
                    ' dictionary keys one for one.
                    columns.ForEach(Sub(col As String)
                                        paramNames.Add(col.Replace(" ", "_").Replace("-", "_"))
                                    End Sub)

                    sb.Append(String.Concat("insert into ", DA.GetTableName(DBName, TableName)))
                    sb.Append(String.Concat(" ([", String.Join("], [", columns), "])"))
                    ' Gives "insert into <table> ([Nummer], [Bezeichnung], …) values (@Nummer,
                    ' @Bezeichnung, …)" with one parameter per column.
                    sb.Append(String.Concat(" values (@", String.Join(", @", paramNames), ")"))

                    _SQL = sb.ToString
                End If
                Return _SQL
            End Get
        End Property

        Private ReadOnly Property SQLSelectString As String
            Get
                Static _SQL As String = ""

                If String.IsNullOrEmpty(_SQL) Then
                    Dim sb As New StringBuilder
                    sb.Append("select ")
                    DBColumns.ForEach(Sub(strCol As String)
                                          ' Each column is aliased with the alias prefix, e.g.
                                          ' FirmenMatKal.[Gewinn] as [FirmenMatKalGewinn];
                                          ' CreateEntityFromDataReader reads these prefixed names
                                          ' back.
                                          sb.Append(String.Concat(TableAlias, ".[", strCol, "] as [", TableAlias, strCol, "], "))
                                      End Sub)
                    ' Removes the trailing ", " left by the last column.
                    sb.Remove(sb.Length - 2, 2)
                    sb.Append(String.Concat(" from ", DA.GetTableName(DBName, TableName), " as ", TableAlias))
                    _SQL = sb.ToString
                End If

                Return _SQL
            End Get
        End Property

        ''' <summary>
        ''' Holds only the "update … set" part; Update appends its own where clause. Nummer is among
        ''' the set columns, so it is written back with its own value.
        ''' </summary>
        Private ReadOnly Property SQLUpdateString As String
            Get
                Static _SQL As String = ""

                If String.IsNullOrEmpty(_SQL) Then
                    Dim sb As New StringBuilder

                    sb.Append(String.Concat("update ", DA.GetTableName(DBName, TableName), " set "))
                    DBColumns.ForEach(Sub(strColName As String)
                                          sb.Append(String.Concat("[", strColName, "]=@", strColName.Replace(" ", "_").Replace("-", "_"), ", "))
                                      End Sub)

                    ' Removes the trailing ", " after the last assignment.
                    sb.Remove(sb.Length - 2, 2)
                    _SQL = sb.ToString
                End If

                Return _SQL
            End Get
        End Property

        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Takes up to six characters of each name: "Firmen" and "MatKal" give the alias
                ' "FirmenMatKal".
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "MatKalk"
            End Get
        End Property

        Sub New(pWDDBConnection As WDDBConnection)
            _DBConn = pWDDBConnection
        End Sub

        ''' <summary>
        ''' Maps one reader row to an entity through the aliased column names produced by
        ''' SQLSelectString. Shared, so GetList can hand it to DBSelect as a delegate.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.MatKalk
            Dim ent As New Entities.MatKalk
            With ent
                .Nummer = DataAccess.CInt(pDataReader(TableAlias & "Nummer"))
                .Bezeichnung = DataAccess.CStr(pDataReader(TableAlias & "Bezeichnung"))
                .Gemeinkosten = DataAccess.CDbl(pDataReader(TableAlias & "Gemeinkosten"))
                .Gewinn = DataAccess.CDbl(pDataReader(TableAlias & "Gewinn"))
                .DefaultMatgruppe = DataAccess.CBool(pDataReader(TableAlias & "DefaultMatgruppe"))
            End With
            Return ent
        End Function

        ''' <summary>
        ''' Keys must equal the parameter names built in SQLInsertString and SQLUpdateString, so one
        ''' dictionary serves both insert and update.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Entities.MatKalk) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                .Add("Nummer", pEntity.Nummer)
                .Add("Bezeichnung", pEntity.Bezeichnung)
                .Add("Gemeinkosten", pEntity.Gemeinkosten)
                .Add("Gewinn", pEntity.Gewinn)
                .Add("DefaultMatgruppe", pEntity.DefaultMatgruppe)
            End With
            Return dicParams
        End Function

        Sub Delete(pintNummer As Integer, ByRef prefstrErrMsg As String) Implements Interfaces.IMatKalkRepository.Delete
            prefstrErrMsg = ""
            Try
                Dim sql As String
                Dim dicParams As Dictionary(Of String, Object)

                ' With pintNummer = 0 the statement becomes "where ([Nummer] = @Nummer or [Nummer]
                ' is null)", which also deletes rows without a number.
                sql = "delete from " & DA.GetTableName(DBName, TableName) & " where ([Nummer] = @Nummer" & If(pintNummer = 0, " or [Nummer] is null)", ")")
                dicParams = New Dictionary(Of String, Object)
                dicParams.Add("Nummer", pintNummer)
                DA.DBNonQuery(DBName, sql, dicParams)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first matching row, or Nothing when no row matches or an error occurs. In
        ''' that case the error text is in prefstrErrMsg.
        ''' </summary>
        Function GetByNummer(pintNummer As Integer, ByRef prefstrErrMsg As String) As Entities.MatKalk Implements Interfaces.IMatKalkRepository.GetByNummer
            Dim ent As Entities.MatKalk = Nothing

            prefstrErrMsg = ""
            Try
                Dim AddSQL As String
                Dim dicParams As Dictionary(Of String, Object)
                Dim lst As List(Of Entities.MatKalk)

                ' The filter uses the table alias because it is appended to SQLSelectString; for 0
                ' it becomes "where (FirmenMatKal.[Nummer] = @Nummer or FirmenMatKal.[Nummer] is
                ' null)".
                AddSQL = "where (" & TableAlias & ".[Nummer] = @Nummer" & If(pintNummer = 0, " or " & TableAlias & ".[Nummer] is null)", ")")
                dicParams = New Dictionary(Of String, Object)
                dicParams.Add("Nummer", pintNummer)
                ' GetList sets prefstrErrMsg itself and returns an empty list on failure, so Count
                ' stays 0 and ent stays Nothing.
                lst = GetList(AddSQL, dicParams, prefstrErrMsg)
                If lst.Count > 0 Then ent = lst(0)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return ent
        End Function

        ''' <summary>
        ''' pstrAddSQL is appended after the select with one space between them, so it must start
        ''' with a clause such as "where".
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.MatKalk)
            Dim lst As New List(Of Entities.MatKalk)
            prefstrErrMsg = ""

            Try
                Dim sql As String

                sql = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only MatKalk objects from what DBSelect returns. ToList gives the
                ' caller its own list.
                lst = DA.DBSelect(DBName, sql, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Entities.MatKalk).ToList

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return lst
        End Function

        ''' <summary>
        ''' Passes an empty filter and no parameters, so all rows are returned.
        ''' </summary>
        Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.MatKalk) Implements Interfaces.IMatKalkRepository.GetList
            Dim lst As List(Of Entities.MatKalk)
            lst = GetList("", Nothing, prefstrErrMsg)
            Return lst
        End Function

        ''' <summary>
        ''' On failure nothing is thrown; the caller must check prefstrErrMsg for a non-empty value.
        ''' </summary>
        Sub Insert(pEntity As Entities.MatKalk, ByRef prefstrErrMsg As String) Implements Interfaces.IMatKalkRepository.Insert
            prefstrErrMsg = ""
            Try
                Dim strSQL As String
                Dim dicParams As Dictionary(Of String, Object)

                strSQL = SQLInsertString
                dicParams = CreateParamsDictFromEntity(pEntity)

                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Sub Update(pEntity As Entities.MatKalk, ByRef prefstrErrMsg As String) Implements Interfaces.IMatKalkRepository.Update
            prefstrErrMsg = ""
            Try
                Dim strSQL As String
                Dim dicParams As Dictionary(Of String, Object)

                strSQL = SQLUpdateString
                ' Matches the same way as Delete. An entity with Nummer 0 updates every row whose
                ' Nummer is 0 or null.
                strSQL &= " where ([Nummer] = @Nummer" & If(pEntity.Nummer = 0, " or [Nummer] is null)", ")")
                dicParams = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSQL, dicParams)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Keeps entities in a list per instance and never sets prefstrErrMsg, so callers always see
    ''' the value they passed in.
    ''' </summary>
    Public Class MatKalkRepositoryMock
        Implements Interfaces.IMatKalkRepository

        Private _AllEntities As List(Of Entities.MatKalk)

        ''' <summary>
        ''' Fills the list with six sample entries on first access. All six have Nummer 0.
        ''' </summary>
        Private ReadOnly Property AllEntities As List(Of MatKalk)
            Get
                If IsNothing(_AllEntities) Then
                    _AllEntities = New List(Of Entities.MatKalk)
                    With _AllEntities
                        .Add(New Entities.MatKalk With {.Nummer = 0, .Bezeichnung = "Standard 10% / 10%", .Gemeinkosten = 0.0, .Gewinn = 0.0, .DefaultMatgruppe = True})
                        .Add(New Entities.MatKalk With {.Nummer = 0, .Bezeichnung = "REP-Kalk 30% / 50%", .Gemeinkosten = 0.0, .Gewinn = 0.0, .DefaultMatgruppe = False})
                        .Add(New Entities.MatKalk With {.Nummer = 0, .Bezeichnung = "Mindestzuschlag 0% / 5%", .Gemeinkosten = 0.0, .Gewinn = 0.0, .DefaultMatgruppe = False})
                        .Add(New Entities.MatKalk With {.Nummer = 0, .Bezeichnung = "Kostendeckend 0/0", .Gemeinkosten = 0.0, .Gewinn = 0.0, .DefaultMatgruppe = False})
                        .Add(New Entities.MatKalk With {.Nummer = 0, .Bezeichnung = "Erhöht 10% / 15%", .Gemeinkosten = 0.0, .Gewinn = 0.0, .DefaultMatgruppe = False})
                        .Add(New Entities.MatKalk With {.Nummer = 0, .Bezeichnung = "Abschlagskalkulation", .Gemeinkosten = 0.0, .Gewinn = 0.0, .DefaultMatgruppe = False})
                    End With
                End If
                Return _AllEntities
            End Get
        End Property

        Sub Delete(pintNummer As Integer, ByRef prefstrErrMsg As String) Implements Interfaces.IMatKalkRepository.Delete
            ' Removes every entry with that Nummer; with the seed data, 0 removes all six.
            Me.AllEntities.RemoveAll(Function(o) o.Nummer = pintNummer)
        End Sub

        Function GetByNummer(pintNummer As Integer, ByRef prefstrErrMsg As String) As Entities.MatKalk Implements Interfaces.IMatKalkRepository.GetByNummer
            ' Returns the first entry in list order with that Nummer, or Nothing.
            GetByNummer = (From e In AllEntities
                           Where e.Nummer = pintNummer).FirstOrDefault
        End Function

        Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.MatKalk) Implements Interfaces.IMatKalkRepository.GetList
            ' Returns the internal list itself, so changes the caller makes to it change the
            ' mock's data.
            GetList = AllEntities
        End Function

        ''' <summary>
        ''' Adds the given object without checking for an existing Nummer, so duplicates are kept.
        ''' </summary>
        Sub Insert(pEntity As Entities.MatKalk, ByRef prefstrErrMsg As String) Implements Interfaces.IMatKalkRepository.Insert
            Me.AllEntities.Add(pEntity)
        End Sub

        Sub Update(pEntity As Entities.MatKalk, ByRef prefstrErrMsg As String) Implements Interfaces.IMatKalkRepository.Update
            ' Only the first entry with that Nummer is replaced, with the result of
            ' ObjectExtensions.Copy. When no entry matches, nothing changes.
            Dim intIndex As Integer = Me.AllEntities.FindIndex(Function(o) o.Nummer = pEntity.Nummer)
            If intIndex >= 0 Then
                Me.AllEntities(intIndex) = Common.VB.ExtensionMethods.ObjectExtensions.Copy(Of Entities.MatKalk)(pEntity)
            End If
        End Sub
    End Class

End Namespace
