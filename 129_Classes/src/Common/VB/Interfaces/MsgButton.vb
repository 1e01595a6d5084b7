' Button sets a message dialog can offer; no member has value 2.
Namespace Common.VB.Interfaces
    Public Enum MsgButton
        OK = 0
        OKCancel = 1
        YesNoCancel = 3
        YesNo = 4
    End Enum
End Namespace
