' Lists the menu color themes, numbered implicitly from Office = 0 to Bunt = 5.
Namespace Common.VB.Styles

Public Enum EnumCodexMenuColorTheme
    Office
    Online
    Classic
    Red
    Blue
    Bunt
End Enum

End Namespace
