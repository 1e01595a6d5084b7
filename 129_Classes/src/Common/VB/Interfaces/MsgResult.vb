' Answers a dialog can return; no member has values 3 to 5.
Namespace Common.VB.Interfaces
    Public Enum MsgResult
        None = 0
        OK = 1
        Cancel = 2
        Yes = 6
        No = 7
    End Enum
End Namespace
