' Represents one Aufmass row keyed by project number and AufmassNr, and lists, counts, reads and
' inserts such rows through a DataAccess object. Every database method first picks the target
' database: the passed temp database name when the connection type is JET and that name is
' non-empty, otherwise the Projek constant; the table name is then resolved through GetTableName.
' Rows become objects through InitByDataRow, which maps DBNull to 0 or "". InsertToDB writes the
' row and then rereads it with ReadFromDB, so the instance ends up holding what the database
' stored, including RecordNr.
Imports Common.Classes

Namespace Classes.DataClasses
Public Class Projek_Aufmass

	Public Const DBNAME As String = "Projek"
	Public Const TABLENAME As String = "Aufmass"

	Public Property AufmassNr As Integer
	Public Property Bezeichnung As String
	Public Property PrjNr As String
	Public Property RecordNr As Integer

#Region "CTR"

	Public Sub New()
		MyBase.New
		' Clear gives a new instance defined values (0 and "") instead of Nothing strings.
		Clear()
	End Sub

#End Region

	Public Sub Clear()
		Me.AufmassNr = 0
		Me.Bezeichnung = ""
		Me.PrjNr = ""
		Me.RecordNr = 0
	End Sub

	Public Sub Copy(pSource As Projek_Aufmass)
		Me.AufmassNr = pSource.AufmassNr
		Me.Bezeichnung = pSource.Bezeichnung
		Me.PrjNr = pSource.PrjNr
		Me.RecordNr = pSource.RecordNr
	End Sub

	Public Shared Function GetAufmasseByPrjNr(pDA As DataAccess, pstrPrjNr As String, pstrTempDB As String) As List(Of Projek_Aufmass)
		Dim lst As New List(Of Projek_Aufmass)
		Dim lstRet As New List(Of Projek_Aufmass)
		Dim xRow As DataRow
		Dim aufm As Projek_Aufmass
		Dim ds As DataSet
		Dim strSQL As String
		Dim dictParam As Dictionary(Of String, Object)
		Dim strDB As String

		' Example: JET with "TempA" uses TempA; JET with "" or any non-JET type uses Projek.
		If pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB) Then
			strDB = pstrTempDB
		Else
			strDB = DBNAME
		End If

		strSQL = "select AufmassNr, Bezeichnung, PrjNr, RecordNr from " & pDA.GetTableName(strDB, TABLENAME)
		' PrjNr is passed as a parameter, not concatenated; results come in ascending AufmassNr
		' order.
		strSQL &= " where PrjNr=@PrjNr order by AufmassNr"

		dictParam = New Dictionary(Of String, Object)
		dictParam.Add("PrjNr", pstrPrjNr)

		ds = pDA.DBSelect(strDB, strSQL, dictParam)

		' Only the first result table is read; no matching rows give an empty list.
		For Each xRow In ds.Tables(0).Rows
			aufm = New Projek_Aufmass
			aufm.InitByDataRow(xRow)
			lst.Add(aufm)
		Next
		lstRet = lst

		Return lstRet
	End Function

	Public Shared Function GetMaxAufmassNr(pDA As DataAccess, pstrPrjNr As String, pstrTempDB As String) As Integer
		Dim intRet As Integer = 0
		Dim ds As DataSet
		Dim strSQL As String
		Dim dictParam As Dictionary(Of String, Object)
		Dim obj As Object
		Dim strDB As String

		If pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB) Then
			strDB = pstrTempDB
		Else
			strDB = DBNAME
		End If

		' max() over no matching rows still returns one row, holding NULL.
		strSQL = "select max(AufmassNr) as [MaxAufmassNr] from " & pDA.GetTableName(strDB, TABLENAME)
		strSQL &= " where PrjNr=@PrjNr"

		dictParam = New Dictionary(Of String, Object)
		dictParam.Add("PrjNr", pstrPrjNr)

		ds = pDA.DBSelect(strDB, strSQL, dictParam)

		If ds.Tables(0).Rows.Count > 0 Then
			obj = ds.Tables(0).Rows(0).Item("MaxAufmassNr")
			' The NULL case means the project has no Aufmass yet, so the result is 0.
			If Not IsDBNull(obj) Then
				intRet = CType(obj, Integer)
			End If
		End If

		Return intRet
	End Function

	Private Sub InitByDataRow(pRow As DataRow)
		' Each column falls back to 0 or "" when the database value is DBNull.
		Me.AufmassNr = If(IsDBNull(pRow.Item("AufmassNr")), 0, CInt(pRow.Item("AufmassNr")))
		Me.Bezeichnung = If(IsDBNull(pRow.Item("Bezeichnung")), "", CStr(pRow.Item("Bezeichnung")))
		Me.PrjNr = If(IsDBNull(pRow.Item("PrjNr")), "", CStr(pRow.Item("PrjNr")))
		Me.RecordNr = If(IsDBNull(pRow.Item("RecordNr")), 0, CInt(pRow.Item("RecordNr")))
	End Sub

	Public Function InsertToDB(pDA As DataAccess, pstrTempDB As String) As Boolean
		Dim blnRet As Boolean = False
		Dim strDB As String
		Dim strSQL As String
		Dim strTable As String
		Dim dictParam As Dictionary(Of String, Object)

		If pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB) Then
			strDB = pstrTempDB
		Else
			strDB = DBNAME
		End If

		strTable = pDA.GetTableName(strDB, TABLENAME)

		' RecordNr is not written, so its value comes only from the reread below.
		strSQL = "insert into " & strTable & " (AufmassNr, Bezeichnung, PrjNr)"
		strSQL &= " values (@AufmassNr, @Bezeichnung, @PrjNr)"

		dictParam = New Dictionary(Of String, Object)
		dictParam.Add("AufmassNr", Me.AufmassNr)
		dictParam.Add("Bezeichnung", Me.Bezeichnung)
		dictParam.Add("PrjNr", Me.PrjNr)

		If Not pDA.DBNonQuery(strDB, strSQL, dictParam) Then
			Return blnRet
		End If

		' The row is reread by PrjNr and AufmassNr; if that fails, False is returned although the
		' insert itself succeeded.
		If Not ReadFromDB(pDA, Me.PrjNr, Me.AufmassNr, pstrTempDB) Then
			Return blnRet
		End If

		blnRet = True

		Return blnRet
	End Function

	Public Function ReadFromDB(pDA As DataAccess, pstrPrjNr As String, pintAufmassNr As Integer, pstrTempDB As String) As Boolean
		Dim blnRet As Boolean = False
		Dim ds As DataSet
		Dim strSQL As String
		Dim dictParam As Dictionary(Of String, Object)
		Dim strDB As String
		Dim strTable As String

		' Clearing first means a failed read leaves defaults, not the previous row's values.
		Me.Clear()

		If pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB) Then
			strDB = pstrTempDB
		Else
			strDB = DBNAME
		End If

		strTable = pDA.GetTableName(strDB, TABLENAME)
		strSQL = "select AufmassNr, Bezeichnung, PrjNr, RecordNr from " & strTable & " where PrjNr=@PrjNr and AufmassNr=@AufmassNr"

		dictParam = New Dictionary(Of String, Object)
		dictParam.Add("PrjNr", pstrPrjNr)
		dictParam.Add("AufmassNr", pintAufmassNr)

		ds = pDA.DBSelect(strDB, strSQL, dictParam)
		' No match returns False with the object still cleared.
		If ds.Tables(0).Rows.Count <= 0 Then
			Return blnRet
		End If

		' If several rows match, only the first one is loaded.
		InitByDataRow(ds.Tables(0).Rows(0))

		blnRet = True

		Return blnRet
	End Function
End Class
End Namespace
