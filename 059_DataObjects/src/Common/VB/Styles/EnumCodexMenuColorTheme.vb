' Lists the selectable menu color themes, numbered from zero.
Namespace Common.VB.Styles

    Public Enum EnumCodexMenuColorTheme

        Office = 0
        Online = 1
        Classic = 2
        Red = 3
        Blue = 4
        Bunt = 5

    End Enum

End Namespace
