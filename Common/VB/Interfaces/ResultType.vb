Namespace Common.VB.Interfaces
    ''' <summary>
    ''' Outcome of a service call, compared with a service result's code (Success = 0, the code of a call that went
    ''' through, as DokuManServiceResult.ResultCode.OK).
    ''' </summary>
    Public Enum ResultType
        Success = 0
    End Enum
End Namespace
