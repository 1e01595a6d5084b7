Imports Common.VB.Classes

Namespace DataClasses
    Partial Public Class MatKalkProjekt

    End Class
End Namespace
