Namespace My.Resources
    ''' <summary>
    ''' Images of the forms (frmStart's search buttons); the files are embedded beside this one.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property suche_24 As Global.System.Drawing.Bitmap =
            New Global.System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("suche_24.png"))
    End Module
End Namespace
