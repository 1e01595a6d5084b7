' Describes a pin on a map (position, image, tooltip and styling), with a method that places such
' a pin on a given map layer. The method works on its parameter rather than on the instance it is
' called on, so any instance can add any pin.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Media
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Map
Imports Common.VB.Data.Repositories
Imports Common.VB.Data
#End Region 'Imports

Namespace Classes
Public Class MapPinPointSpecial

#Region "Properties"
    ''' <summary>
    ''' Each call recenters the map on the new pin, so after several calls the map shows the last
    ''' pin added. The latitude and longitude are copied into a fresh Location before being set on
    ''' the MapPinPoint. Errors are shown in a message box, and the pin is then not added.
    ''' </summary>
    Public Sub AddMapPinPointSpecial(pMapPinPointSpecial As MapPinPointSpecial, pRadMap As RadMap, pInformationLayer As InformationLayer)
        Try

            Dim tMapPinPoint As MapPinPoint = New MapPinPoint With {.ImageSource = pMapPinPointSpecial.Image, .ToolTip = pMapPinPointSpecial.ToolTip}
            Dim tLocationSender As New Location
            tLocationSender.Latitude = pMapPinPointSpecial.Location.Latitude
            tLocationSender.Longitude = pMapPinPointSpecial.Location.Longitude
            pRadMap.Center = tLocationSender
            tMapPinPoint.SetValue(MapLayer.LocationProperty, tLocationSender)

            pInformationLayer.Items.Add(tMapPinPoint)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "")
        End Try
    End Sub
    Public Property MapPinPointsSpecial As List(Of MapPinPointSpecial)
    Public Property Location As Location
    Public Property Image As ImageSource
    Public Property ToolTip As String
    Public Property Text As String
    Public Property Background As SolidColorBrush
    Public Property Foreground As SolidColorBrush
    Public Property Source As String
    Public Property Visibility As Visibility
    Public Property BorderBrush() As Brush
#End Region 'Properties

End Class
End Namespace
