''' <summary>
''' Pairs a tree view item name with an integer total per instance.
''' </summary>
Friend Class TreeViewItemsKategorienHelper

	Property Total As Integer
	Property TreeViewItemName As String
End Class
