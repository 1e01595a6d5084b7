Namespace DataObjects
    ''' <summary>
    ''' A column of the planner's grids, listed in Settings.GridViewColumns.
    ''' </summary>
    Public Class DataObjectColumn
    End Class
End Namespace
