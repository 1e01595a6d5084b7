' Converts between screen pixels, device-independent pixels at 96 per inch, typographic points at
' 72 per inch and twips at 1440 per inch. Conversions that depend on the screen use DpiX or DpiY,
' which read the resolution once from a Graphics object for the screen and cache it in shared
' fields.
Imports System.Drawing


Namespace Common.VB.Classes


''' <summary>
''' Hilfsklasse zum konvertieren von Zeichnungseinheiten
''' </summary>
Public Class PixelHelper

    ''' <summary>
    ''' Zero marks the DPI as not yet read. After the first read the value stays cached for the life
    ''' of the process, so later changes to display scaling are not seen.
    ''' </summary>
    Private Shared _DpiX As Double = 0
    Private Shared _DpiY As Double = 0


    ''' <summary>
    ''' Hinweis: 1440 Twips entsprechen einem Inch
    ''' </summary>
    Public Const TwipsPerInch As Double = 1440


    Public Shared ReadOnly Property DpiX() As Double
        Get
            If _DpiX = 0 Then
                Using graphicsObject As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    _DpiX = graphicsObject.DpiX
                End Using
            End If
            Return _DpiX
        End Get
    End Property

    Public Shared ReadOnly Property DpiY() As Double
        Get
            If _DpiY = 0 Then
                Using graphicsObject As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    _DpiY = graphicsObject.DpiY
                End Using
            End If
            Return _DpiY
        End Get
    End Property


    Public Shared Function PixelsToDipsX(ByVal pdblPixels As Double) As Double
        ' At 144 DPI, 150 pixels give 150 * 96 / 144 = 100 DIPs.
        Return pdblPixels * 96 / DpiX
    End Function

    Public Shared Function PixelsToDipsY(ByVal pdblPixels As Double) As Double
        Return pdblPixels * 96 / DpiY
    End Function

    Public Shared Function PixelsToPoints(ByVal pdblPixels As Double) As Double
        ' Uses the fixed 96 per inch rather than the measured DPI, so 96 pixels always give 72
        ' points whatever the actual screen is.
        Return pdblPixels * 72 / 96
    End Function

    Public Shared Function PointsToPixels(ByVal pdblPoints As Double) As Double
        Return pdblPoints * 96 / 72
    End Function

    Public Shared Function TwipsToPixelsX(ByVal pdblTwips As Double) As Double
        ' At 96 DPI, 1440 twips (one inch) give 96 pixels; at 120 DPI, 720 twips give 60 pixels.
        Return pdblTwips * DpiX / TwipsPerInch
    End Function

    Public Shared Function TwipsToPixelsY(ByVal pdblTwips As Double) As Double
        Return pdblTwips * DpiY / TwipsPerInch
    End Function

End Class


End Namespace
