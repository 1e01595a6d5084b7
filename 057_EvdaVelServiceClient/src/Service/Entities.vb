' Rows of the EvdaVel cloud database (db/EvdaVelCloud.sql): one class per table, with the columns of the
' shared model of the same name.
Namespace Global.EvdaVel.Service.Data.Entities
    ''' <summary>
    ''' None of these classes adds a member to its shared model. Mapper maps each class of this
    ''' namespace to its base type and back, and EvdaVelService fills them by matching column names
    ''' to the inherited properties.
    ''' </summary>
    Public Class WebArbeitsfortschritt : Inherits [Shared].Models.WebArbeitsfortschritt : End Class
    Public Class WebArtikelLeistung : Inherits [Shared].Models.WebArtikelLeistung : End Class
    Public Class WebGeraetMitarbeiter : Inherits [Shared].Models.WebGeraetMitarbeiter : End Class
    Public Class WebKundeLogo : Inherits [Shared].Models.WebKundeLogo : End Class
    Public Class WebLohnart : Inherits [Shared].Models.WebLohnart : End Class
    Public Class WebMitarbeiter : Inherits [Shared].Models.WebMitarbeiter : End Class
    Public Class WebPosition : Inherits [Shared].Models.WebPosition : End Class
    ''' <summary>
    ''' Mapper scans the assembly of this class for the namespace.
    ''' </summary>
    Public Class WebProjekt : Inherits [Shared].Models.WebProjekt : End Class
    Public Class WebRegistrierung : Inherits [Shared].Models.WebRegistrierung : End Class
    Public Class WebSicht : Inherits [Shared].Models.WebSicht : End Class
    Public Class WebTagesplanung : Inherits [Shared].Models.WebTagesplanung : End Class
    Public Class WebZeitwert : Inherits [Shared].Models.WebZeitwert : End Class
End Namespace
