' Saves and restores the column widths and row heights of a WPF Grid through the ISettings store
' inherited from ViewStateBase. MapFromView copies the grid's sizes into two lists, and Save
' writes those lists as one string value. Load parses the string back into the lists, and
' MapToView applies them to a grid. The stored text has two lines, column widths first and row
' heights second, each a space-separated list of GridLength strings.
Imports Common.VB.Interfaces
Imports System.Windows
Imports System.Windows.Controls

Namespace Common.VB.Classes.ViewStateManager

	Public Class GridViewState
		Inherits ViewStateBase

#Region "Private properties"

		Private ReadOnly Property ColWidths As List(Of GridLength)

		Private ReadOnly Property RowHeights As List(Of GridLength)

#End Region

#Region "Constructors"

		''' <summary>
		''' Initializes a new instance of the <see cref="GridViewState"/> class.
		''' </summary>
		Public Sub New()

			MyBase.New()
			_ColWidths = New List(Of GridLength)
			_RowHeights = New List(Of GridLength)

		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="GridViewState"/> class.
		''' </summary>
		Public Sub New(ByVal pstrViewName As String, ByVal pstrGridName As String, ByVal pSettings As ISettings)

			MyBase.New(pstrViewName, pstrGridName, pSettings)
			_ColWidths = New List(Of GridLength)
			_RowHeights = New List(Of GridLength)

		End Sub

#End Region

		''' <summary>
		''' Loads the persisted state.
		''' </summary>
		Public Overrides Sub Load()

			Dim converter As New GridLengthConverter
			Dim obj As Object = Nothing
			obj = Settings.ReadSetting(ViewName, ControlName, GetType(String))
			If Not IsNothing(obj) Then

				' CRLF and LF are both turned into CR before splitting, so text with any line
				' ending gives column widths at index 0 and row heights at index 1.
				Dim listValues = CStr(obj).Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr).ToList
				ColWidths.Clear()
				If listValues.Count > 0 Then

					Dim stringSizes = listValues(0)
					If Not String.IsNullOrEmpty(stringSizes) Then

						For Each stringSize In stringSizes.Split()

							' Each token goes through GridLengthConverter with the invariant
							' culture, so "Auto", "2*" and "100" become an auto, a star and a
							' pixel length.
							Dim size = DirectCast(converter.ConvertFromInvariantString(stringSize), System.Windows.GridLength)
							ColWidths.Add(size)

						Next

					End If

				End If

				' Row heights are cleared even when there is no second line, which leaves the list
				' empty. If no setting is stored at all, both lists keep their earlier contents.
				RowHeights.Clear()
				If listValues.Count > 1 Then

					Dim stringSizes = listValues(1)
					If Not String.IsNullOrEmpty(stringSizes) Then

						For Each stringSize In stringSizes.Split()

							Dim size = DirectCast(converter.ConvertFromInvariantString(stringSize), System.Windows.GridLength)
							RowHeights.Add(size)

						Next

					End If

				End If

			End If

		End Sub

		''' <summary>
		''' Maps the state from a view.
		''' </summary>
		''' <param name="pSourceView">The source view.</param>
		Public Overrides Sub MapFromView(ByVal pSourceView As FrameworkElement)

			Dim grid = CType(FindControl(pSourceView), Grid)
			ColWidths.Clear()
			For Each column As ColumnDefinition In grid.ColumnDefinitions

				ColWidths.Add(column.Width)

			Next
			RowHeights.Clear()
			For Each row As RowDefinition In grid.RowDefinitions

				RowHeights.Add(row.Height)

			Next

		End Sub

		''' <summary>
		''' Maps the state to a view.
		''' </summary>
		''' <param name="pDestView">The target view.</param>
		Public Overrides Sub MapToView(ByVal pDestView As FrameworkElement)

			Dim grid = CType(FindControl(pDestView), Grid)
			' Sizes are applied only when the stored count equals the grid's definition count, so
			' a grid that gained or lost a column keeps its own widths. Columns and rows are
			' checked separately.
			If ColWidths.Count = grid.ColumnDefinitions.Count Then

				For i = 0 To ColWidths.Count - 1

					grid.ColumnDefinitions(i).Width = ColWidths(i)

				Next

			End If
			If RowHeights.Count = grid.RowDefinitions.Count Then

				For i = 0 To RowHeights.Count - 1

					grid.RowDefinitions(i).Height = RowHeights(i)

				Next

			End If

		End Sub

		''' <summary>
		''' Persists the state.
		''' </summary>
		Public Overrides Sub Save()

			Dim listData As New List(Of String)
			Dim strSizes As String = ""
			For Each size As GridLength In ColWidths

				If Not String.IsNullOrEmpty(strSizes) Then
					strSizes &= " "
				End If
				' Sizes are joined with single spaces, so widths Auto, 2* and 100 give "Auto 2*
				' 100", which Load splits on whitespace.
				strSizes &= size.ToString

			Next
			listData.Add(strSizes)
			strSizes = ""
			For Each size As GridLength In RowHeights

				If Not String.IsNullOrEmpty(strSizes) Then
					strSizes &= " "
				End If
				strSizes &= size.ToString

			Next
			listData.Add(strSizes)
			' The row line is written even when it is empty, so the text always has two lines,
			' column widths first.
			Dim strControlData As String = String.Join(vbCrLf, listData)
			Settings.WriteSetting(ViewName, ControlName, strControlData)

		End Sub

	End Class

End Namespace
