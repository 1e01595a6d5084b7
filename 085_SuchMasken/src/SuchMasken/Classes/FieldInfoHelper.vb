' Wraps a sequence of column settings and reads or changes one entry at a time, found by field
' name without regard to case under the invariant culture. When no entry matches, the getters fall
' back to False or automatic width and the setters do nothing. Each getter and setter looks the
' entry up again through GetFieldInfo.
Namespace SuchMasken.Classes
	Public Class FieldInfoHelper

		Public ReadOnly Property FieldInfos As IEnumerable(Of Common.VB.UserControls.FindListUserControl.FieldInfo)

		Sub New(pFieldInfos As IEnumerable(Of Common.VB.UserControls.FindListUserControl.FieldInfo))
			FieldInfos = pFieldInfos
		End Sub

		Public Function GetFieldInfo(pstrFieldName As String) As Common.VB.UserControls.FindListUserControl.FieldInfo
			' A null sequence acts like an empty one, so every getter returns its fallback and
			' every setter is skipped.
			If IsNothing(FieldInfos) Then Return Nothing

			' Only the first match is used, so a duplicate name hides later entries; "kunde" finds
			' an entry named "Kunde".
			Return FieldInfos.FirstOrDefault(Function(fi) String.Equals(fi.FieldName, pstrFieldName, StringComparison.InvariantCultureIgnoreCase))
		End Function

		Public Function GetIsFilterActive(pstrFieldName As String) As Boolean
			Dim objFieldInfo As Common.VB.UserControls.FindListUserControl.FieldInfo = GetFieldInfo(pstrFieldName)

			If IsNothing(objFieldInfo) Then Return False

			Return objFieldInfo.IsFilterActive
		End Function

		Public Function GetIsVisible(pstrFieldName As String) As Boolean
			Dim objFieldInfo As Common.VB.UserControls.FindListUserControl.FieldInfo = GetFieldInfo(pstrFieldName)

			If IsNothing(objFieldInfo) Then Return False

			Return objFieldInfo.IsVisible
		End Function

		Public Function GetWidth(pstrFieldName As String) As Telerik.Windows.Controls.GridViewLength
			Dim objFieldInfo As Common.VB.UserControls.FindListUserControl.FieldInfo = GetFieldInfo(pstrFieldName)

			If IsNothing(objFieldInfo) Then Return Telerik.Windows.Controls.GridViewLength.Auto

			Return objFieldInfo.Width
		End Function

		Public Sub SetIsFilterActive(pstrFieldName As String, pbolIsFilterActive As Boolean)
			Dim objFieldInfo As Common.VB.UserControls.FindListUserControl.FieldInfo = GetFieldInfo(pstrFieldName)

			' Unknown names are ignored without any signal to the caller that nothing was set.
			If Not IsNothing(objFieldInfo) Then
				objFieldInfo.IsFilterActive = pbolIsFilterActive
			End If
		End Sub

		Public Sub SetIsVisible(pstrFieldName As String, pbolIsVisible As Boolean)
			Dim objFieldInfo As Common.VB.UserControls.FindListUserControl.FieldInfo = GetFieldInfo(pstrFieldName)

			If Not IsNothing(objFieldInfo) Then
				objFieldInfo.IsVisible = pbolIsVisible
			End If
		End Sub

		Public Sub SetWidth(pstrFieldName As String, pWidth As Telerik.Windows.Controls.GridViewLength)
			Dim objFieldInfo As Common.VB.UserControls.FindListUserControl.FieldInfo = GetFieldInfo(pstrFieldName)

			If Not IsNothing(objFieldInfo) Then
				objFieldInfo.Width = pWidth
			End If
		End Sub

	End Class
End Namespace
