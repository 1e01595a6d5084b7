' Loads rows of the AufmassPositionen table into objects of this class and writes single rows
' back, all through a DataAccess helper. Every database method picks its database the same way:
' the temp database name when the helper is of the JET type and that name is not empty, otherwise
' DBNAME. Reads share the select built by GetSQLReadString, which joins each position to its
' Aufmass row, and InitByDataRow turns each result row into an object. InsertToDB first makes sure
' the parent Aufmass row exists, then inserts the position and reads it back to load the RecordNr
' that the insert does not supply.
Imports System.Collections.Generic


Imports System.Data.OleDb



Imports Common
Imports Common.Classes

Namespace Classes.DataClasses
    ''' <summary>
    ''' One row of AufmassPositionen, plus the Bezeichnung of its parent Aufmass row, which comes
    ''' only from the joined select.
    ''' </summary>
    Public Class Projek_AufmassPosition

        ''' <summary>
        ''' Fallback database name, used whenever the helper is not JET or no temp database name is
        ''' given.
        ''' </summary>
        Public Const DBNAME As String = "Projek"
        Public Const TABLENAME As String = "AufmassPositionen"

        Private _AufmassBezeichnung As String
        ''' <summary>
        ''' Has a private setter, so outside code cannot change it; InsertToDB never writes it,
        ''' because the value belongs to the Aufmass table.
        ''' </summary>
        Public Property AufmassBezeichnung As String
            Get
                Return _AufmassBezeichnung
            End Get
            Private Set(value As String)
                _AufmassBezeichnung = value
            End Set
        End Property

        Private _AufmassNr As Integer
        Public Property AufmassNr As Integer
            Get
                Return _AufmassNr
            End Get
            Set(value As Integer)
                _AufmassNr = value
            End Set
        End Property
        Private _Benutzer As String
        Public Property Benutzer As String
            Get
                Return _Benutzer
            End Get
            Set(value As String)
                _Benutzer = value
            End Set
        End Property
        Private _Berechnung As String
        Public Property Berechnung As String
            Get
                Return _Berechnung
            End Get
            Set(value As String)
                _Berechnung = value
            End Set
        End Property
        Private _Bezeichnung As String
        Public Property Bezeichnung As String
            Get
                Return _Bezeichnung
            End Get
            Set(value As String)
                _Bezeichnung = value
            End Set
        End Property
        Private _PrjNr As String
        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set(value As String)
                _PrjNr = value
            End Set
        End Property
        ''' <summary>
        ''' DeleteFromDB uses this as its only key, and ReadFromDB sorts by it in descending order;
        ''' InsertToDB leaves it out of the insert and fills it by the read-back.
        ''' </summary>
        Private _RecordNr As Integer
        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                _RecordNr = value
            End Set
        End Property
        ''' <summary>
        ''' InsertToDB ignores the value held here and stores DateTime.Now, so after a successful
        ''' insert and read-back it holds the time that was stored.
        ''' </summary>
        Private _DatumAenderung As DateTime
        Public Property DatumAenderung As DateTime
            Get
                Return _DatumAenderung
            End Get
            Set(value As DateTime)
                _DatumAenderung = value
            End Set
        End Property
        Private _Schluessel As String
        Public Property Schluessel As String
            Get
                Return _Schluessel
            End Get
            Set(value As String)
                _Schluessel = value
            End Set
        End Property
        Private _Zeile As Integer
        Public Property Zeile As Integer
            Get
                Return _Zeile
            End Get
            Set(value As Integer)
                _Zeile = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same defaults that InitByDataRow applies to DBNull columns, so DatumAenderung
        ''' becomes the current time rather than an empty date.
        ''' </summary>
        Public Sub Clear()

            AufmassBezeichnung = ""
            AufmassNr = 0
            Benutzer = ""
            Berechnung = ""
            Bezeichnung = ""
            PrjNr = ""
            RecordNr = 0
            DatumAenderung = DateTime.Now
            Schluessel = ""
            Zeile = 0
        End Sub

        ''' <summary>
        ''' Copies every field, including AufmassBezeichnung, which outside code cannot set; pSource
        ''' must not be Nothing, or the first line throws a NullReferenceException.
        ''' </summary>
        Public Sub Copy(ByVal pSource As Projek_AufmassPosition)

            AufmassBezeichnung = pSource.AufmassBezeichnung
            AufmassNr = pSource.AufmassNr
            Benutzer = pSource.Benutzer
            Berechnung = pSource.Berechnung
            Bezeichnung = pSource.Bezeichnung
            PrjNr = pSource.PrjNr
            RecordNr = pSource.RecordNr
            DatumAenderung = pSource.DatumAenderung
            Schluessel = pSource.Schluessel
            Zeile = pSource.Zeile
        End Sub

        ''' <summary>
        ''' Deletes by RecordNr alone, so the object must hold a loaded or read-back RecordNr; the
        ''' result mirrors what DBNonQuery returns and does not say how many rows matched.
        ''' </summary>
        Public Function DeleteFromDB(ByVal pDA As DataAccess, ByVal pstrTempDB As String) As Boolean

            DeleteFromDB = False

            ' For example, JET with "Temp" gives "Temp", JET with an empty name gives DBNAME, and
            ' any other type with "Temp" still gives DBNAME.
            Dim strDB As String = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB),
                                     pstrTempDB, DBNAME)

            ' The table name is resolved through the chosen database, so the same TABLENAME can be
            ' qualified differently depending on that choice.
            Dim strTbl As String = pDA.GetTableName(strDB, TABLENAME)

            Dim strSQL As String = "delete from " & strTbl & " where RecordNr=@RecordNr"

            Dim htParameters As New Dictionary(Of String, Object)

            htParameters.Add("RecordNr", RecordNr)

            If Not pDA.DBNonQuery(strDB, strSQL, htParameters) Then
                Exit Function
            Else
                DeleteFromDB = True
            End If

        End Function
        ''' <summary>
        ''' Expects every column from GetSQLReadString, including the AufmassBezeichnung alias;
        ''' DBNull becomes "", 0 or the current time, and any other value is converted implicitly
        ''' from Object to the property type.
        ''' </summary>
        Private Sub InitByDataRow(ByVal pRow As DataRow)
            AufmassBezeichnung = If(IsDBNull(pRow("AufmassBezeichnung")), "", pRow("AufmassBezeichnung"))
            AufmassNr = If(IsDBNull(pRow("AufmassNr")), 0, pRow("AufmassNr"))
            Benutzer = If(IsDBNull(pRow("Benutzer")), "", pRow("Benutzer"))
            Berechnung = If(IsDBNull(pRow("Berechnung")), "", pRow("Berechnung"))
            Bezeichnung = If(IsDBNull(pRow("Bezeichnung")), "", pRow("Bezeichnung"))
            PrjNr = If(IsDBNull(pRow("PrjNr")), "", pRow("PrjNr"))
            RecordNr = If(IsDBNull(pRow("RecordNr")), 0, pRow("RecordNr"))
            DatumAenderung = If(IsDBNull(pRow("DatumAenderung")), DateTime.Now, pRow("DatumAenderung"))
            Schluessel = If(IsDBNull(pRow("Schluessel")), "", pRow("Schluessel"))
            Zeile = If(IsDBNull(pRow("Zeile")), 0, pRow("Zeile"))

        End Sub

        ''' <summary>
        ''' Returns True only if the insert succeeds and the row can then be found again by
        ''' Schluessel, AufmassNr, Zeile and PrjNr.
        ''' </summary>
        Public Function InsertToDB(ByVal pDA As DataAccess, ByVal pstrTempDB As String) As Boolean

            InsertToDB = False

            Dim strDB As String = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB),
                                     pstrTempDB, DBNAME)

            ' In Projek_Aufmass schauen ob es den Aufmass schon gibt  und ggf. anlegen
            Dim tmpProjekAufmass As New Projek_Aufmass
            ' The joined read needs a matching Aufmass row, so a position without one could never
            ' be read back; if none is found for PrjNr and AufmassNr, one is created here. The
            ' result of that insert is not checked.
            If Not tmpProjekAufmass.ReadFromDB(pDA, Me.PrjNr, Me.AufmassNr, pstrTempDB) Then
                tmpProjekAufmass.Clear()
                tmpProjekAufmass.AufmassNr = Me.AufmassNr
                ' The new Aufmass row takes the position's Bezeichnung, or, if it is empty, a
                ' generated label: AufmassNr 3 with an empty Bezeichnung gives "Aufmaß 3".
                tmpProjekAufmass.Bezeichnung = If(String.IsNullOrEmpty(Me.Bezeichnung), "Aufmaß " & Me.AufmassNr.ToString, Me.Bezeichnung)
                tmpProjekAufmass.PrjNr = Me.PrjNr
                tmpProjekAufmass.InsertToDB(pDA, pstrTempDB)
            End If

            Dim strTbl As String = pDA.GetTableName(strDB, TABLENAME)

            Dim strSQL As String = "insert into " & strTbl
            ' RecordNr is not listed, and AufmassBezeichnung has no column in this table.
            strSQL &= " (AufmassNr, Benutzer, Berechnung, Bezeichnung, PrjNr, DatumAenderung, Schluessel, Zeile)"
            strSQL &= " values (@AufmassNr, @Benutzer, @Berechnung, @Bezeichnung, @PrjNr, @DatumAenderung, @Schluessel, @Zeile)"

            Dim htParameters As New Dictionary(Of String, Object)

            htParameters.Add("AufmassNr", AufmassNr)
            htParameters.Add("Benutzer", Benutzer)
            htParameters.Add("Berechnung", Berechnung)
            htParameters.Add("Bezeichnung", Bezeichnung)
            htParameters.Add("PrjNr", PrjNr)
            ' The current time is stored here instead of the DatumAenderung property.
            htParameters.Add("DatumAenderung", DateTime.Now)
            htParameters.Add("Schluessel", Schluessel)
            htParameters.Add("Zeile", Zeile)
            ' If the insert fails, the method returns False without reading back, and RecordNr
            ' keeps its old value.
            If Not pDA.DBNonQuery(strDB, strSQL, htParameters) Then
                Exit Function
            End If

            ' The row is read back by Schluessel, AufmassNr, Zeile and PrjNr. If several rows
            ' share these four values, the one with the highest RecordNr, the newest row, is
            ' loaded.
            If Not Me.ReadFromDB(pDA, Me.Schluessel, Me.AufmassNr, Me.Zeile, Me.PrjNr, pstrTempDB) Then
                Exit Function
            Else
                InsertToDB = True
            End If

        End Function

        ''' <summary>
        ''' Returns every position of one Aufmass in a project, in Zeile order. Because the select
        ''' uses an inner join, positions without a matching Aufmass row are left out; if no row
        ''' matches, the list is empty.
        ''' </summary>
        Public Shared Function GetAufmassPositionenByPrjNrAndAufmassNr(ByVal pDA As DataAccess, ByVal pstrPrjNr As String, ByVal pintAufmassNr As Integer,
            ByVal pstrTempDB As String) As List(Of Projek_AufmassPosition)
            GetAufmassPositionenByPrjNrAndAufmassNr = New List(Of Projek_AufmassPosition)

            Dim lstReturn As New List(Of Projek_AufmassPosition)

            Dim strDB As String = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB),
                                     pstrTempDB, DBNAME)


            Dim strTbl As String = pDA.GetTableName(strDB, TABLENAME)
            Dim strSQL As String = Projek_AufmassPosition.GetSQLReadString(pDA, pstrTempDB)
            strSQL &= " where " & strTbl & ".PrjNr = @PrjNr"
            strSQL &= " and " & strTbl & ".AufmassNr = @AufmassNr"
            ' AufmassNr is fixed by the where clause, so in practice the rows are ordered by Zeile
            ' alone.
            strSQL &= " order by " & strTbl & ".AufmassNr, " & strTbl & ".Zeile"

            Dim htParams As New Dictionary(Of String, Object)

            htParams.Add("PrjNr", pstrPrjNr)
            htParams.Add("AufmassNr", pintAufmassNr)

            Dim ds As DataSet
            ds = pDA.DBSelect(strDB, strSQL, htParams)
            Dim tmp As Projek_AufmassPosition
            Dim row As DataRow

            ' Each row gets its own new object, so the objects in the list share no state.
            For Each row In ds.Tables(0).Rows
                tmp = New Projek_AufmassPosition
                tmp.InitByDataRow(row)
                lstReturn.Add(tmp)
            Next
            GetAufmassPositionenByPrjNrAndAufmassNr = lstReturn
        End Function


        ''' <summary>
        ''' Returns every position with the given Schluessel in a project, across all Aufmass
        ''' numbers, ordered by AufmassNr and then Zeile; it is empty if none match.
        ''' </summary>
        Public Shared Function GetAufmassPositionenBySchluessel(ByVal pDA As DataAccess, ByVal pstrSchluessel As String, ByVal pstrPrjNr As String,
            ByVal pstrTempDB As String) As List(Of Projek_AufmassPosition)
            GetAufmassPositionenBySchluessel = New List(Of Projek_AufmassPosition)

            Dim lstReturn As New List(Of Projek_AufmassPosition)

            Dim strDB As String = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB),
                                     pstrTempDB, DBNAME)


            Dim lstPositionen As New List(Of Projek_AufmassPosition)
            Dim strTbl As String = pDA.GetTableName(strDB, TABLENAME)
            Dim strSQL As String = Projek_AufmassPosition.GetSQLReadString(pDA, pstrTempDB)
            ' Callers append their where and order by clauses to the select from GetSQLReadString,
            ' so every column must be qualified with the table name to avoid clashing with the
            ' joined table.
            strSQL &= " where " & strTbl & ".Schluessel = @Schluessel"
            strSQL &= " and " & strTbl & ".PrjNr = @PrjNr"
            strSQL &= " order by " & strTbl & ".AufmassNr, " & strTbl & ".Zeile"

            Dim htParams As New Dictionary(Of String, Object)

            htParams.Add("Schluessel", pstrSchluessel)
            htParams.Add("PrjNr", pstrPrjNr)

            Dim ds As DataSet
            ds = pDA.DBSelect(strDB, strSQL, htParams)
            Dim tmp As Projek_AufmassPosition
            Dim row As DataRow

            For Each row In ds.Tables(0).Rows
                tmp = New Projek_AufmassPosition
                tmp.InitByDataRow(row)
                lstPositionen.Add(tmp)
            Next
            GetAufmassPositionenBySchluessel = lstPositionen
        End Function

        ''' <summary>
        ''' Builds only the select, from and join parts, without where or order by. Both tables are
        ''' resolved in the same database, so the temp database must also contain an Aufmass table.
        ''' </summary>
        Private Shared Function GetSQLReadString(ByVal pDA As DataAccess, ByVal pstrTempDB As String) As String
            GetSQLReadString = ""

            Dim strDB As String = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB),
                                     pstrTempDB, DBNAME)

            Dim strTbl As String = pDA.GetTableName(strDB, TABLENAME)
            Dim strTblAufmass As String = pDA.GetTableName(strDB, "Aufmass")

            Dim strSQL As String = "select "
            ' The alias keeps the Aufmass Bezeichnung apart from the position's own Bezeichnung
            ' column, because InitByDataRow reads both by name.
            strSQL &= strTblAufmass & ".Bezeichnung as [AufmassBezeichnung], "

            strSQL &= strTbl & ".AufmassNr, "
            strSQL &= strTbl & ".Benutzer, "
            strSQL &= strTbl & ".Berechnung, "
            strSQL &= strTbl & ".Bezeichnung, "
            strSQL &= strTbl & ".PrjNr, "
            strSQL &= strTbl & ".RecordNr, "
            strSQL &= strTbl & ".DatumAenderung, "
            strSQL &= strTbl & ".Schluessel, "
            strSQL &= strTbl & ".Zeile"

            strSQL &= " from " & strTbl
            strSQL &= " inner join " & strTblAufmass
            ' The join matches on both PrjNr and AufmassNr, because an Aufmass number on its own
            ' can repeat across projects.
            strSQL &= " on " & strTbl & ".PrjNr = " & strTblAufmass & ".PrjNr and " & strTbl & ".AufmassNr = " & strTblAufmass & ".AufmassNr"

            GetSQLReadString = strSQL
        End Function

        ''' <summary>
        ''' Loads the matching row into this object. Because of the descending RecordNr sort, the
        ''' first row is the one with the highest RecordNr; for example, with RecordNr 7 and 12
        ''' sharing the key, 12 is loaded.
        ''' </summary>
        Public Function ReadFromDB(ByVal pDA As DataAccess, ByVal pstrSchluessel As String,
             ByVal pintAufmassNr As Integer, ByVal pintZeile As Integer,
             ByVal pstrPrjNr As String, ByVal pstrTempDB As String) As Boolean
            ReadFromDB = False

            Dim strDB As String = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB),
                                     pstrTempDB, DBNAME)

            Dim strTbl As String = pDA.GetTableName(strDB, TABLENAME)

            Dim strSQL As String = Projek_AufmassPosition.GetSQLReadString(pDA, pstrTempDB)
            strSQL &= " where " & strTbl & ".Schluessel=@Schluessel and " & strTbl & ".AufmassNr=@AufmassNr"
            strSQL &= " and " & strTbl & ".Zeile=@Zeile"
            strSQL &= " and " & strTbl & ".PrjNr=@PrjNr"
            strSQL &= " order by " & strTbl & ".RecordNr desc"
            Dim htParams As New Dictionary(Of String, Object)

            htParams.Add("Schluessel", pstrSchluessel)
            htParams.Add("AufmassNr", pintAufmassNr)
            htParams.Add("Zeile", pintZeile)
            htParams.Add("PrjNr", pstrPrjNr)

            Dim ds As DataSet
            ds = pDA.DBSelect(strDB, strSQL, htParams)

            ' If no row matches, the method returns False and leaves every field of this object
            ' unchanged.
            If ds.Tables(0).Rows.Count <= 0 Then
                Exit Function
            End If
            Me.InitByDataRow(ds.Tables(0).Rows(0))
            ReadFromDB = True
        End Function

    End Class
End Namespace
