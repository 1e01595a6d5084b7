Imports System.Runtime.CompilerServices

Namespace Common.VB.Classes
    ''' <summary>
    ''' AddRange for the collections that have none (ObservableCollection of the view models, dictionaries).
    ''' </summary>
    Public Module CollectionExtensions
        <Extension()>
        Public Sub AddRange(Of T)(pcolTarget As ICollection(Of T), plisItems As IEnumerable(Of T))
            For Each item In plisItems
                pcolTarget.Add(item)
            Next
        End Sub
    End Module
End Namespace
