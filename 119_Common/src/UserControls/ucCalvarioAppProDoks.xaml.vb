Namespace UserControls
    ''' <summary>
    ''' The CalvarioApp-Pro documents of a period and their orders (view of ViewModels.CalvarioAppProDoksViewModel).
    ''' </summary>
    Partial Public Class ucCalvarioAppProDoks
    End Class
End Namespace
