' Initializes the control and sets its language to de-DE so bound values format in German.
Namespace UserControls
Public Class ucProjektDetail

    Public Sub New()
        InitializeComponent()
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage("de-DE")
    End Sub

End Class
End Namespace
