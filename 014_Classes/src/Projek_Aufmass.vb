' Maps rows of the Aufmass table, keyed by PrjNr and AufmassNr, to objects and writes new ones
' back through the DataAccess helper passed into each call. Every database method picks its
' database the same way: it uses the given temp database name when that is non-empty, otherwise
' DBNAME, and resolves the table through GetTableName. All reads go through InitByDataRow, which
' turns DBNull into 0 or an empty string. Errors never reach callers: each method shows a message
' box and returns its default, which is an empty list, 0 or False.
Imports System.Windows
Imports Common.Classes

Public Class Projek_Aufmass
    Public Const DBNAME As String = "Projek"
    Public Const TABLENAME As String = "Aufmass"

#Region "Properties"
    Public Property AufmassNr As Integer
    Public Property Bezeichnung As String
    Public Property PrjNr As String
    ''' <summary>
    ''' Read from the table but left out of the insert, so it only gets a value from a read-back.
    ''' </summary>
    Public Property RecordNr As Integer
#End Region

#Region "Constructor & Co."

    Public Sub New()
        Me.Clear()
    End Sub

    Public Sub Clear()
        Me.AufmassNr = 0
        Me.Bezeichnung = ""
        Me.PrjNr = ""
        Me.RecordNr = 0
    End Sub

    ''' <summary>
    ''' A Nothing pSource throws on the first property access, so after the message box this object
    ''' is left unchanged.
    ''' </summary>
    Public Sub Copy(pSource As Projek_Aufmass)
        Try
            Me.AufmassNr = pSource.AufmassNr
            Me.Bezeichnung = pSource.Bezeichnung
            Me.PrjNr = pSource.PrjNr
            Me.RecordNr = pSource.RecordNr

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_Aufmass.Copy()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

#Region "Shared Methods"

    Public Shared Function GetAufmasseByPrjNr(pDA As DataAccess, pstrPrjNr As String, pstrTempDBName As String) As List(Of Projek_Aufmass)
        GetAufmasseByPrjNr = New List(Of Projek_Aufmass)
        Try
            ' For example, an empty or Nothing temp name reads from Projek, while a name such as
            ' ProjekTempDB is used as given.
            Dim strDBName As String = If(String.IsNullOrEmpty(pstrTempDBName), Projek_Aufmass.DBNAME, pstrTempDBName)
            Dim colAufmass As New List(Of Projek_Aufmass)

            Dim strSql As String = "select AufmassNr, Bezeichnung, PrjNr, RecordNr from " & pDA.GetTableName(strDBName, Projek_Aufmass.TABLENAME)
            strSql &= " where PrjNr=@PrjNr order by AufmassNr"
            Dim sqlParams As New Dictionary(Of String, Object)
            sqlParams.Add("PrjNr", pstrPrjNr)
            Dim objDs As DataSet = pDA.DBSelectDS(strDBName, strSql, sqlParams)

            ' Rows arrive sorted by AufmassNr. The list becomes the result only after the loop, so
            ' a failure partway through returns the empty list rather than the rows read so far.
            For Each objRow As DataRow In objDs.Tables(0).Rows
                Dim objEntry As New Projek_Aufmass
                objEntry.InitByDataRow(objRow)
                colAufmass.Add(objEntry)
            Next

            GetAufmasseByPrjNr = colAufmass

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_Aufmass.GetAufmasseByPrjNr()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    Public Shared Function GetMaxAufmassNr(pDA As DataAccess, pstrPrjNr As String, pstrTempDBName As String) As Integer
        GetMaxAufmassNr = 0
        Try
            Dim strDBName As String = If(String.IsNullOrEmpty(pstrTempDBName), Projek_Aufmass.DBNAME, pstrTempDBName)
            Dim strSql As String = "select max(AufmassNr) as [MaxAufmassNr] from " & pDA.GetTableName(strDBName, Projek_Aufmass.TABLENAME)
            strSql &= " where PrjNr=@PrjNr"
            Dim sqlParams As New Dictionary(Of String, Object)
            sqlParams.Add("PrjNr", pstrPrjNr)
            Dim objDs As DataSet = pDA.DBSelectDS(strDBName, strSql, sqlParams)

            ' max over no matching rows still yields one row holding NULL, which leaves the result
            ' at 0. A project with AufmassNr 1, 2 and 5 returns 5.
            If objDs.Tables(0).Rows.Count > 0 Then
                Dim objValue As Object = objDs.Tables(0).Rows(0).Item("MaxAufmassNr")
                If Not IsDBNull(objValue) Then
                    GetMaxAufmassNr = CInt(objValue)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_Aufmass.GetMaxAufmassNr()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

#End Region

#Region "DB-Functions"

    Private Sub InitByDataRow(pRow As DataRow)
        Try
            ' If a cast fails, the properties set before it keep their new values.
            Me.AufmassNr = If(IsDBNull(pRow.Item("AufmassNr")), 0, CInt(pRow.Item("AufmassNr")))
            Me.Bezeichnung = If(IsDBNull(pRow.Item("Bezeichnung")), "", CStr(pRow.Item("Bezeichnung")))
            Me.PrjNr = If(IsDBNull(pRow.Item("PrjNr")), "", CStr(pRow.Item("PrjNr")))
            Me.RecordNr = If(IsDBNull(pRow.Item("RecordNr")), 0, CInt(pRow.Item("RecordNr")))

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_AufmassPosition.InitByDataRow()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Function InsertToDB(pDA As DataAccess, pstrTempDBName As String) As Boolean
        InsertToDB = False
        Try
            Dim strDBName As String = If(String.IsNullOrEmpty(pstrTempDBName), Projek_Aufmass.DBNAME, pstrTempDBName)
            Dim strTableName As String = pDA.GetTableName(strDBName, Projek_Aufmass.TABLENAME)

            ' RecordNr is not inserted; the read-back below fills it from the stored row.
            Dim strSql As String = "insert into " & strTableName & " (AufmassNr, Bezeichnung, PrjNr)"
            strSql &= " values (@AufmassNr, @Bezeichnung, @PrjNr)"
            Dim sqlParams As New Dictionary(Of String, Object)
            sqlParams.Add("AufmassNr", Me.AufmassNr)
            sqlParams.Add("Bezeichnung", Me.Bezeichnung)
            sqlParams.Add("PrjNr", Me.PrjNr)
            pDA.DBNonQuery(strDBName, strSql, sqlParams)

            ' Me.PrjNr and Me.AufmassNr are evaluated as arguments before ReadFromDB clears the
            ' object, so the lookup uses the values just inserted. If no row is found, the
            ' function returns False even though the insert already ran.
            If Not ReadFromDB(pDA, Me.PrjNr, Me.AufmassNr, strDBName) Then Exit Function
            InsertToDB = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_Aufmass.InsertToDB()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    Public Function ReadFromDB(pDA As DataAccess, pstrPrjNr As String, pintAufmassNr As Integer, pstrTempDBName As String) As Boolean
        ReadFromDB = False
        Try
            ' Clearing first means a miss leaves the object empty rather than still holding the
            ' previous record.
            Me.Clear()
            Dim strDBName As String = If(String.IsNullOrEmpty(pstrTempDBName), Projek_Aufmass.DBNAME, pstrTempDBName)
            Dim strTableName As String = pDA.GetTableName(strDBName, Projek_Aufmass.TABLENAME)

            Dim strSql As String = "select AufmassNr, Bezeichnung, PrjNr, RecordNr from " & strTableName & " where PrjNr=@PrjNr and AufmassNr=@AufmassNr"
            Dim sqlParams As New Dictionary(Of String, Object)
            sqlParams.Add("PrjNr", pstrPrjNr)
            sqlParams.Add("AufmassNr", pintAufmassNr)
            Dim objDs As DataSet = pDA.DBSelectDS(strDBName, strSql, sqlParams)

            ' If several rows share the same PrjNr and AufmassNr, only the first returned row is
            ' used.
            If objDs.Tables(0).Rows.Count > 0 Then
                Me.InitByDataRow(objDs.Tables(0).Rows(0))
                ReadFromDB = True
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_Aufmass.ReadFromDB()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

#End Region

End Class
