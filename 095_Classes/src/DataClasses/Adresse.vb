Namespace DataClasses
    ''' <summary>
    ''' Address of one address type (AdressenRepository): the address entity of Common.VB.Data.Entities with its type.
    ''' </summary>
    Public Class Adresse
        Inherits Common.VB.Data.Entities.Adresse

        Public Property AdressArt As EnumAdressArt
    End Class
End Namespace
