' Lists the menu colour theme choices, numbered from 0 to 5.
Imports Classes
Namespace Global.Common.VB.Styles

    Public Enum EnumCalvarioMenuColorTheme
        Office = 0
        Online = 1
        Classic = 2
        Red = 3
        Blue = 4
        Bunt = 5
    End Enum

End Namespace
