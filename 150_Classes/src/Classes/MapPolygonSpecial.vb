' Holds the vertices and styling of a polygon for a map, with a helper that appends vertices to
' Points.
#Region "Imports"

Imports System.Windows.Media
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls.Map

#End Region 'Imports

Namespace Classes
Public Class MapPolygonSpecial

#Region "Methods"

    Public Sub AddLocation(pLocation As Location)
        Try
            ' Points is created on first use, so callers can add vertices without initializing it.
            ' Locations is never touched here.
            If IsNothing(Points) Then
                Points = New LocationCollection
            End If
            Points.Add(pLocation)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "")
        End Try
    End Sub

#End Region 'Methods

#Region "Properties"

    Public Property Locations As List(Of Location)
    Public Property Points As LocationCollection
    Public Property Thickness As Double
    Public Property StrokeColor As SolidColorBrush
    Public Property FillColor As SolidColorBrush
    Public Property ToolTip As String
    Public Property ID As Integer

#End Region 'Properties

End Class
End Namespace
