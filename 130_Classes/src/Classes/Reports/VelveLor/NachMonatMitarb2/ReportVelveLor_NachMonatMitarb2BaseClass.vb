' Makes the base report's DataSet navigable from each Ueberschrift row to its Lohnwerte rows by
' adding a relation on Id and UeberschriftId; derived classes supply only formula entries and the
' default XML.
Namespace Classes.Reports.VelveLor.NachMonatMitarb2


	Public MustInherit Class ReportVelveLor_NachMonatMitarb2BaseClass
		Inherits LLReportBaseClass

		Public Sub New()
		End Sub


		#Region "Public Methods"

		Public Overrides Function GetFields() As Object
			Dim dsReturn As Object = New DataSet

			Try
				Dim ds As DataSet = CType(MyBase.GetFields(), DataSet)
				Dim datarel As New DataRelation("Ueberschrift_Lohnwerte", ds.Tables("Ueberschrift").Columns("Id"), ds.Tables("Lohnwerte").Columns("UeberschriftId"))
				ds.Relations.Add(datarel)

				dsReturn = ds
			Catch objException As Exception
				' On failure an empty DataSet is returned instead of the base data.
				Global.Common.VB.Dialogs.CdMsgBox.ShowErr(objException)
			End Try

			Return dsReturn
		End Function

		#End Region

	End Class
End Namespace
