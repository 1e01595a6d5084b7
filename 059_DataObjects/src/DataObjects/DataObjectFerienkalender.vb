' Plain holder for a labelled date range given by DatumVon and DatumBis; it has no behaviour of
' its own.
Imports System.Runtime.CompilerServices

Namespace DataObjects
    Public Class DataObjectFerienkalender

#Region "Properties"
        Public Property DatumVon As Date
        Public Property DatumBis As Date
        Public Property Bezeichnung As String
#End Region

    End Class
End Namespace
