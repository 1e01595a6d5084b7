' Names the menu color themes; Office, implicitly zero, is the default value.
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
