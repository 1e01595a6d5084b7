Namespace DataClasses
    ''' <summary>
    ''' Row of SMitarb_Stammdaten: the employee entity of Common.VB.Data.Entities with the column Aktiv.
    ''' </summary>
    Public Class MitarbStammdaten
        Inherits Common.VB.Data.Entities.Mitarbeiter

        Public Property Aktiv As Boolean
    End Class
End Namespace
