Namespace Windows
    Partial Public Class MainWindow

        ''' <summary>
        ''' Shows the Calvario newsletters of AppSettings.NewsletterDataContext (menu item "Newsletter").
        ''' </summary>
        Private Sub OpenCalvarioNewsletter()
            Dim winNews As New CalvarioNews With {.Owner = Me}
            winNews.ShowDialog()
        End Sub

    End Class
End Namespace
