''' <summary>
''' The VB6 colour constants that Konfig's defaults name (RGB values as the caller's ini files hold them).
''' </summary>
Friend Module VB6Farben
    Friend Const vbRed As Integer = 255
    Friend Const vbMagenta As Integer = 16711935
End Module
