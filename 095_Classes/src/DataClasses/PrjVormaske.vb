Namespace DataClasses
    ''' <summary>
    ''' Row of Projek_Vormaske (PrjVormaskeRepository): the project entity of Common.VB.Data.Entities.
    ''' </summary>
    Public Class PrjVormaske
        Inherits Common.VB.Data.Entities.PrjVormaske
    End Class
End Namespace
