' Loads every row of the FremdKalk table in the Firmen database as FremdKalk objects. GetList
' builds the SQL with the table name from DA, runs it and converts each column through DataAccess
' helpers. Exceptions do not propagate: the message goes into the ByRef argument and an empty list
' comes back, so callers must check the message to tell a failure from an empty table.
Imports Common.VB.Classes

Namespace SuchMasken.Classes
	Public Class FremdKalkRepository

		Public ReadOnly Property DA As DataAccess

		Sub New(pDA As DataAccess)
			Me._DA = pDA
		End Sub


		Public Shared ReadOnly Property DBName As String
			Get
				Return "Firmen"
			End Get
		End Property
		Public Shared ReadOnly Property TableName As String
			Get
				Return "FremdKalk"
			End Get
		End Property

		Public Function GetList(ByRef prefstrErrMsg As String) As List(Of FremdKalk)
			' Reset first so that a message left from an earlier call is not taken for a new
			' error.
			prefstrErrMsg = ""

			Try
				'SQL erzeugen
				Dim strSql As String = "select DefaultFremdgruppe, Gemeinkosten, Gewinn, Nummer"
				strSql &= " from " & DA.GetTableName(DBName, TableName)

				'Daten holen
				Dim objDS As DataSet = DA.DBSelectDS(DBName, strSql, Nothing)

				'Rückgabeliste erzeugen
				Dim lst As New List(Of FremdKalk)

				'Datensätze auswerten
				For Each r As DataRow In objDS.Tables(0).Rows
					'Satz erzeugen und Daten setzen
					Dim objFremdKalk As New FremdKalk With {
						.DefaultFremdgruppe = DataAccess.CBool(r("DefaultFremdgruppe")),
						.Gemeinkosten = DataAccess.CDbl(r("Gemeinkosten")),
						.Gewinn = DataAccess.CDbl(r("Gewinn")),
						.Nummer = DataAccess.CInt(r("Nummer"))
					}

					'Satz der Rückgabeliste hinzufügen
					lst.Add(objFremdKalk)
				Next

				Return lst
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

				Return New List(Of FremdKalk)
			End Try

		End Function

	End Class
End Namespace
