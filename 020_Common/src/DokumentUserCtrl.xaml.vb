''' <summary>
''' Code-behind holds no logic; the tile view and document viewer are laid out in XAML.
''' </summary>
Public Class DokumentUserCtrl

End Class
