Imports Common.VB.Classes.Reporting

Namespace Classes
Public Class DruckListen

    ''' <summary>
    ''' Holds an observable ReportFile collection, created with each instance.
    ''' </summary>
    Public Property Liste() As New ObjectModel.ObservableCollection(Of ReportFile)

End Class   ' DruckListen
End Namespace
