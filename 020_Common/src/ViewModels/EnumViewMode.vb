' Lists two view modes; TileView is zero, the default value.
Namespace ViewModels
    Public Enum EnumViewMode
        TileView
        GridView
    End Enum
End Namespace
