Imports System.Runtime.CompilerServices

Namespace Codex.ErrorHandling

  ''' <summary>
  ''' The error text of Common.VB.Classes.ErrorHelper as an extension of Exception (ex.GetErrMsg()).
  ''' </summary>
  Public Module ExceptionExtensions

    <Extension()>
    Public Function GetErrMsg(pEx As Exception, Optional pbolLimitMsg As Boolean = False) As String
      Return Global.Common.VB.Classes.ErrorHelper.GetErrMsg(pEx, pbolLimitMsg)
    End Function

  End Module

End Namespace
