' Wraps a Calvobex Google map, drawing ball pins and polylines on two feature layers, and groups
' pins into pin lines whose polyline runs through all of their pins in the order they were added.
' Construct it with a map, then await InitializeAsync before any other call, because only that
' method creates the layers the other methods use. The PinLines list is the shared state:
' AddPinToPinLineAsync adds to its last entry, and the hide, show and remove methods find a pin
' line's features in the layers by reference through GetLineIndex and GetPinIndex. Apart from
' InitializeAsync's map check, errors are shown through DialogService and not rethrown, and the
' methods that return a feature then return Nothing.
Imports Common.VB.Interfaces
Imports Calvobex.GoogleMap
Imports Calvobex.GoogleMap.Features
Imports Calvobex.GoogleMap.Features.Markers
Imports Calvobex.GoogleMap.Features.Collections.MarkerCollections
Imports Calvobex.GoogleMap.FeatureLayers
Imports Calvobex.GoogleMap.FeatureLayers.MarkerLayers
Imports Calvobex.GoogleMap.CalvobexData
Imports System.Collections.ObjectModel
Imports System.Threading.Tasks

Namespace Classes.CALVOBEX

    Public Class CalvobexGoogleMapHelper

#Region "Shared Constants"

        Public Const CalvobexGoogleMapLicenseKey As String = "YOUR_CALVOBEX_LICENSE_KEY"
        Public Const GoogleApiKey As String = "YOUR_GOOGLE_API_KEY"
        Public Const MapId As String = ""

#End Region

        ''' <summary>
        ''' Set only by the constructor, through its backing field.
        ''' </summary>
        Private ReadOnly Property CalvobexGoogleMap As Map

        ''' <summary>Layer that holds all pins</summary>
        Private ReadOnly Property MarkerLayer As BallPinLayer

        ''' <summary>
        ''' One fixed color for every pin and line that the pin-line methods create.
        ''' </summary>
        Private Shared ReadOnly Property PinLineColor As CalvobexColor
            Get
                Return CalvobexColor.Orange
            End Get
        End Property

        ''' <summary>
        ''' Pin lines in creation order; AddPinToPinLineAsync always adds to the last entry, and
        ''' hidden pin lines stay here until RemovePinLineAsync drops them.
        ''' </summary>
        Private ReadOnly Property PinLines As New List(Of PinLine)

        ''' <summary>Layer that holds all lines</summary>
        Private ReadOnly Property PolylineLayer As PolylineLayer

#Region "Constructor #####################################################################################################################"

        ''' <summary>
        ''' Rejects Nothing. The layers are not created here; InitializeAsync does that once the map
        ''' is ready.
        ''' </summary>
        Public Sub New(pCalvobexGoogleMap As Map)

            If pCalvobexGoogleMap Is Nothing Then Throw New ArgumentNullException(NameOf(pCalvobexGoogleMap))

            _CalvobexGoogleMap = pCalvobexGoogleMap

        End Sub

#End Region

#Region "Read-Methods ####################################################################################################################"

        ''' <summary>
        ''' Linear search by reference identity, returning -1 when the line is not in the layer,
        ''' when pLine is Nothing, or when the search throws (for example before InitializeAsync has
        ''' set the layer).
        ''' </summary>
        Public Function GetLineIndex(pLine As Polyline) As Integer

            Dim lintIndex As Integer = -1

            Try

                Dim llngIndex As Integer = -1

                For llngCount As Integer = 0 To PolylineLayer.Collection.Count - 1

                    If PolylineLayer.Collection(llngCount) Is pLine Then
                        llngIndex = llngCount
                        Exit For
                    End If

                Next

                lintIndex = llngIndex

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try

            Return lintIndex

        End Function

        ''' <summary>
        ''' Same reference search as GetLineIndex, but over the marker layer.
        ''' </summary>
        Private Function GetPinIndex(pPin As BallPin) As Integer

            Dim lintIndex As Integer = -1

            Try

                Dim llngIndex As Integer = -1

                For llngCount As Integer = 0 To MarkerLayer.Collection.Count - 1

                    If MarkerLayer.Collection(llngCount) Is pPin Then
                        llngIndex = llngCount
                        Exit For
                    End If

                Next

                lintIndex = llngIndex

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try

            Return lintIndex

        End Function

#End Region


#Region "Public Methods ##################################################################################################################"

        Public Async Function InitializeAsync() As Task

            ' Checked outside the Try, so an uninitialized map throws to the caller instead of
            ' being shown as a dialog.
            If Not CalvobexGoogleMap.IsMapInitialized Then
                Throw New InvalidOperationException("CalvobexGoogleMapHelper.New(): Map not inialized")
            End If

            Try

                ' The marker layer is created first; if that call fails, the polyline layer is
                ' never requested and both layer properties may stay Nothing.
                _MarkerLayer = Await CalvobexGoogleMap.FeatureLayerCollection.AddBallPinLayerAsync("MarkerLayerId")
                _PolylineLayer = Await CalvobexGoogleMap.FeatureLayerCollection.AddPolylineLayerAsync("PolylineLayerId")

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try

        End Function


        Public Async Function AddLineAsync(plisLocations As List(Of GeoData.LatLng), pColor As CalvobexColor) As Task(Of Polyline)

            Dim lLine As Polyline

            Try

                ' Line width is fixed at 3; the last argument passes default display settings.
                lLine = New Polyline(New GeoData.Path(plisLocations))

                Await PolylineLayer.Collection.AddAsync(lLine, DisplaySettings.EFeatureDisplayMode.NotSet,
                                                      New DisplaySettings.PolylineDisplaySettings() With {.StrokeColor = pColor,
                                                                                                          .StrokeWeight = 3},
                                                      New DisplaySettings.PolylineDisplaySettings())

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
                Return Nothing
            End Try

            Return lLine

        End Function

        Public Async Function AddPinAsync(pLocation As GeoData.LatLng, pColor As CalvobexColor, pstrChar As String) As Task(Of BallPin)

            Dim lBallPin As BallPin

            Try

                ' ShowPinLineAsync re-creates pins by passing an existing pin's Text back in as
                ' pstrChar.
                lBallPin = New BallPin(pLocation.Lat, pLocation.Lng, "", pstrChar)

                Await MarkerLayer.Collection.AddAsync(lBallPin, DisplaySettings.EFeatureDisplayMode.NotSet,
                                                      New DisplaySettings.Markers.BallPinDisplaySettings() With {.FillColor = pColor},
                                                      New DisplaySettings.Markers.BallPinDisplaySettings())

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
                Return Nothing
            End Try

            Return lBallPin

        End Function

        Public Async Function AddPinToPinLineAsync(pLocation As GeoData.LatLng, pbolCreateNewPinLine As Boolean, pintPinIndex As Integer) As Task(Of PinLine)

            Try

                ' Pins from every pin line, so auto-numbering is unique across all lines and not
                ' only within the current one.
                Dim llisExistingPins As List(Of BallPin) = PinLines.SelectMany(Function(pl) pl.Pins).ToList()

                Dim lintPinIndex As Integer = pintPinIndex
                ' An index of 0 means auto-number: take the largest number after the leading "P"
                ' in any pin's Text and add one. For example, pins P1 and P3 give 3 + 1, so the
                ' new pin is "P4"; with no pins the result is "P1". Any other index is used as
                ' given, with no duplicate check. If a Text has no number after "P", CInt throws
                ' and the catch returns Nothing.
                If lintPinIndex = 0 Then
                    If llisExistingPins.Count > 0 Then
                        lintPinIndex = llisExistingPins.Select(Function(p) CInt(Mid(p.Text, Len("P") + 1))).Max()
                    End If
                    lintPinIndex += 1
                End If

                ' create new pin
                Dim lBallPin As BallPin = Await AddPinAsync(pLocation, PinLineColor, "P" + lintPinIndex.ToString())
                ' If the pin could not be added, the pin lines stay unchanged.
                If lBallPin Is Nothing Then Return Nothing

                If pbolCreateNewPinLine Then
                    PinLines.Add(New PinLine())
                End If
                ' If PinLines is empty and no new line was requested, this index is -1 and the
                ' catch returns Nothing.
                Dim lPinLine As PinLine = PinLines(PinLines.Count - 1)

                lPinLine.Pins.Add(lBallPin)

                ' A line needs at least two pins. It is rebuilt from all pins instead of being
                ' extended, so the old polyline is removed first. On the second pin, Line is still
                ' Nothing, so the lookup gives -1 and nothing is removed.
                If lPinLine.Pins.Count > 1 Then

                    Dim lPolylineIndex As Integer = GetLineIndex(lPinLine.Line)
                    If lPolylineIndex >= 0 Then
                        ' remove polyline
                        Await PolylineLayer.Collection.RemoveAsync(lPolylineIndex)
                    End If

                    ' add new pin line
                    Dim llisLatLngs As List(Of GeoData.LatLng) = lPinLine.Pins.Select(Function(p) New GeoData.LatLng(p.Lat, p.Lng)).ToList()
                    ' If AddLineAsync fails, Line becomes Nothing, and a later call draws it again
                    ' from all the pins.
                    lPinLine.Line = Await AddLineAsync(llisLatLngs, PinLineColor)

                End If

                Return lPinLine


            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Removes the pin line's features from the map but keeps it in PinLines, so
        ''' ShowPinLineAsync can draw it again later.
        ''' </summary>
        Public Async Function HidePinLineAsync(pPinLine As PinLine) As Task

            Try

                Dim lintIndex As Integer = GetLineIndex(pPinLine.Line)

                If lintIndex >= 0 Then
                    ' remove polyline
                    Await PolylineLayer.Collection.RemoveAsync(lintIndex)
                End If

                For Each lPin As BallPin In pPinLine.Pins

                    ' The index is looked up again for each pin, because each removal shifts the
                    ' positions of the features after it.
                    lintIndex = GetPinIndex(lPin)
                    If lintIndex >= 0 Then
                        ' remove pin
                        Await MarkerLayer.Collection.RemoveAsync(lintIndex)
                    End If

                Next

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try

        End Function

        Public Async Function RemovePinLineAsync(pPinLine As PinLine) As Task

            Try

                ' Hiding first clears the map, so dropping the pin line from the list leaves no
                ' features drawn for it.
                Await HidePinLineAsync(pPinLine)

                PinLines.Remove(pPinLine)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try

        End Function

        Public Async Function ShowPinLineAsync(pPinLine As PinLine) As Task

            Try

                ' Redraws the line only when it is not already in the layer and the pin line has
                ' at least two pins.
                If GetLineIndex(pPinLine.Line) < 0 Then

                    Dim lLatLngs As List(Of GeoData.LatLng) = pPinLine.Pins.Select(Function(p) New GeoData.LatLng(p.Lat, p.Lng)).ToList()

                    If lLatLngs.Count > 1 Then
                        ' add new pin line
                        pPinLine.Line = Await AddLineAsync(lLatLngs, PinLineColor)
                    End If

                End If

                ' An index loop instead of For Each, because a pin that is re-created replaces its
                ' own list entry.
                For lintCount As Integer = 0 To pPinLine.Pins.Count - 1

                    Dim lPin As BallPin = pPinLine.Pins(lintCount)
                    If GetPinIndex(lPin) < 0 Then
                        ' add pin
                        Dim lNewPin As BallPin = Await AddPinAsync(New GeoData.LatLng(lPin.Lat, lPin.Lng), PinLineColor, lPin.Text)
                        ' A new BallPin object is stored so that later reference lookups find the
                        ' pin actually shown. It has the same position, color and Text as the old
                        ' one. If creation fails, the old pin is kept and stays hidden.
                        If lNewPin IsNot Nothing Then pPinLine.Pins(lintCount) = lNewPin
                    End If

                Next

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try

        End Function

#End Region

    End Class

End Namespace
