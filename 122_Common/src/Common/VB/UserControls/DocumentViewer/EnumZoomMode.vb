' Zoom mode passed with an integer zoom to IDocViewer.LoadDoc.
Namespace Common.VB.UserControls.DocumentViewer

    Public Enum EnumZoomMode
        Custom
        FitWidth
    End Enum

End Namespace
