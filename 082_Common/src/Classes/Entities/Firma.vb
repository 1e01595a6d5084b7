Namespace Classes.Entities
    ''' <summary>
    ''' A company of the table Velvelor_Firma (the shared entity VelvelorFirma).
    ''' </summary>
    Public Class Firma
        Inherits Common.VB.Data.Entities.VelvelorFirma
    End Class
End Namespace
