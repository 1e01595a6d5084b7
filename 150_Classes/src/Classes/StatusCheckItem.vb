' Extends Dokument with the work-order and unique GUIDs, planned and new dates, and a list of
' processing states with the selected index.
Imports Dokumentenmanagement.API

Namespace Classes
Public Class StatusCheckItem
    Inherits Dokument

#Region "Properties"

    Public Property ArbeitsauftragGUID As String
    Public Property UniqueGUID As String
    Public Property DatumGeplant As Date
    Public Property DatumNeu As Date
    Public Property BearbStatusList As List(Of String)
    Public Property BearbStatusSelectedIndex As Integer

#End Region 'Properties

End Class
End Namespace
