Imports System.Windows.Media

Friend Class ColorUtils
    ''' <summary>
    ''' Both types hold 8-bit ARGB channels, so conversion either way loses nothing.
    ''' </summary>
    Public Shared Function FromWindowsMediaColor(ByVal c As System.Windows.Media.Color) As System.Drawing.Color
        Return System.Drawing.Color.FromArgb(CInt(c.A), CInt(c.R), CInt(c.G), CInt(c.B))
    End Function


    Public Shared Function FromSystemDrawingColor(ByVal c As System.Drawing.Color) As System.Windows.Media.Color
        Return New System.Windows.Media.Color With {.A = c.A, .R = c.R, .G = c.G, .B = c.B}
    End Function

    ''' <summary>
    ''' h is clamped to 0..360, and s and l to 0..255 before scaling to 0..1. Example: s = 255, l =
    ''' 128 gives s = 1.0, l ≈ 0.502.
    ''' </summary>
    Public Shared Function HSLToRGB(ByVal h As Integer, ByVal s As Integer, ByVal l As Integer) As Color
        h = Math.Max(0, Math.Min(360, h))
        s = Math.Max(0, Math.Min(255, s))
        l = Math.Max(0, Math.Min(255, l))

        Return ColorUtils.HSLToRGB(CDbl(h), (CDbl(s) / 255), (CDbl(l) / 255))
    End Function ' HSLToRGB


    '''<summary>
    ''' Converts an HSL color value to RGB.
    '''</summary>
    '''<param name="h">The hue [0, 360]</param>
    '''<param name="s">The saturation [0, 1]</param>
    '''<param name="l">The lightness [0, 1]</param>
    '''<returns>The RGB representation</returns>
    Public Shared Function HSLToRGB(ByVal h As Double, ByVal s As Double, ByVal l As Double) As Color
        ' Colors.Black makes alpha 255, and only R, G and B are overwritten below.
        Dim rgb As Color = Colors.Black  ' Set default color

        '' convert hue to [0, 1]
        h /= 360
        '' ensure values are in range [0, 1]
        h = Math.Max(0, Math.Min(1, h))
        s = Math.Max(0, Math.Min(1, s))
        l = Math.Max(0, Math.Min(1, l))

        ' Gray color (saturation = 0)
        If s = 0 Then
            ' achromatic
            rgb.R = CByte(Fix(l * 255))
            ' Fix truncates, so l = 0.5 gives 127 for every channel, not 128.
            rgb.G = CByte(Fix(l * 255))
            rgb.B = CByte(Fix(l * 255))

            Return rgb
        End If

        ' Calculate temporaries used in color conversion
        Dim tmp2 As Double = If(l < 0.5, l * (1.0 + s), l + s - l * s)
        ' tmp2 is the upper and tmp1 the lower channel bound. Example: l = 0.5, s = 1 gives tmp2 =
        ' 1.0, tmp1 = 0.0.
        Dim tmp1 As Double = 2.0 * l - tmp2

        ' Calculate RGB values, which refer to the red, green and
        '  blue elements of the target color.
        Dim rgbTarget() As Double = New Double(2) {}
        Dim rgbCalculated() As Double = New Double(2) {}

        ' Calculate rgb elements, which will be partial values used to find
        '  the actual rgb color values in the third and last step below.
        rgbTarget(0) = h + (1.0 / 3.0) ' r element
        rgbTarget(1) = h   ' g element
        rgbTarget(2) = h - (1.0 / 3.0) ' b element

        ' Calculate the actual rgb values
        Dim i As Integer = 0
        ' The ±1/3 hue offsets can leave [0, 1]. One wrap step is enough because h was clamped to
        ' [0, 1].
        While i <= 2
            If rgbTarget(i) < 0 Then
                ' calculate rgbTarget(i)++
                rgbTarget(i) += 1.0
            ElseIf rgbTarget(i) > 1.0 Then
                ' calculate rgbTarget(i)--
                rgbTarget(i) -= 1.0
            End If

            ' Channel rises below 1/6, stays at tmp2 until 1/2, falls until 2/3, then stays at
            ' tmp1. Example: h = 0, s = 1, l = 0.5 gives (255, 0, 0).
            If 6.0 * rgbTarget(i) < 1.0 Then
                rgbCalculated(i) = tmp1 + (tmp2 - tmp1) * 6.0 * rgbTarget(i)
            ElseIf 2.0 * rgbTarget(i) < 1.0 Then
                rgbCalculated(i) = tmp2
            ElseIf 3.0 * rgbTarget(i) < 2.0 Then
                rgbCalculated(i) = tmp1 + (tmp2 - tmp1) * ((2.0 / 3.0) - rgbTarget(i)) * 6.0
            Else
                rgbCalculated(i) = tmp1
            End If
            i += 1
        End While

        ' CByte rounds to nearest with ties to even, unlike the truncating grey branch. The clamp
        ' keeps the value inside the byte range.
        rgb.R = CByte(Math.Max(0, Math.Min(255, rgbCalculated(0) * 255)))
        rgb.G = CByte(Math.Max(0, Math.Min(255, rgbCalculated(1) * 255)))
        rgb.B = CByte(Math.Max(0, Math.Min(255, rgbCalculated(2) * 255)))

        Return rgb
    End Function ' HSLToRGB


End Class
