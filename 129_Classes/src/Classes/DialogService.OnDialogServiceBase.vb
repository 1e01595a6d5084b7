' Exposes one shared dialog service instance. Its ShowErr override forwards the exception, heading
' and buttons to the base overload together with an empty string list.
Option Explicit On
Option Infer Off
Option Strict On

Imports Common.VB.Classes
Imports Common.VB.Interfaces


Namespace Classes

Public NotInheritable Class DialogService
    Inherits DialogServiceBase


    Public Shared ReadOnly Instance As DialogService = New DialogService()

    Public Overrides Function ShowErr(pException As Exception,
                             Optional pHead As String = "Fehlermeldung",
                             Optional pButton As MsgButton = MsgButton.OKCancel,
                             Optional pHelpCntxtID As String = "") As MsgResult
        ' pHelpCntxtID is not passed on. The base overload receives only this empty list.
        Dim colAdd As New List(Of String)
        Return ShowErr(pException, pHead, pButton, colAdd)
    End Function

End Class

End Namespace
