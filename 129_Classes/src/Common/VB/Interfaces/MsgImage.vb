' Dialog icons; members sharing a value, such as Error, Hand and Stop, compare equal.
Namespace Common.VB.Interfaces
    Public Enum MsgImage
        None = 0
        [Error] = 16
        Hand = 16
        [Stop] = 16
        Question = 32
        Exclamation = 48
        Warning = 48
        Asterisk = 64
        Information = 64
    End Enum
End Namespace
