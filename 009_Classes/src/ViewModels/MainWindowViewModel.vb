' Runs the import of each given file on a worker thread and appends each file's returned log lines
' to one log file in the given folder, named after the mode. IsBusy is set for the whole run so
' the window can block closing.
Imports Common.VB.Classes

Namespace ViewModels
Public Class MainWindowViewModel
	Private ReadOnly _DatanormImporter As Interfaces.IDatanormImporter
	Private ReadOnly _DateiPfade As List(Of String)
	Private ReadOnly _PfadProtokoll As String
	Private ReadOnly _Modus As String

	Public Property IsBusy As Boolean
	Public Sub New(pDatanormImporter As Interfaces.IDatanormImporter,
				   plisDateiPfade As List(Of String),
				   pstrPfad As String,
				   pstrModus As String)
		_DatanormImporter = pDatanormImporter
		_DateiPfade = plisDateiPfade
		_PfadProtokoll = pstrPfad
		_Modus = pstrModus
	End Sub
	Private Sub ImportAusfuehren()
		IsBusy = True
		Dim strDateiName As String = String.Empty
		Select Case _Modus
			Case "DATPREIS"
				strDateiName = "DatpreisProtokoll.txt"
			Case "DATANORM"
				strDateiName = "DatanormProtokoll.txt"
		End Select

		For Each strDateiPfad In _DateiPfade
			Dim lisProtokoll As List(Of String) = _DatanormImporter.ImportDatanormDatei(strDateiPfad)
			' Folder and name are joined by plain concatenation, so the folder path must end with
			' its own separator.
			FileHelper.AppendAllLines(_PfadProtokoll & strDateiName, lisProtokoll)
		Next

		IsBusy = False
	End Sub

	Public Async Function ImportAusfuehrenAsync() As Task
		Await Task.Run(Sub() ImportAusfuehren())
	End Function
End Class
End Namespace
