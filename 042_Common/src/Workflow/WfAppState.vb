' Steps of the workflow; MainViewModel maps each one to an AppState.
Namespace Workflow
Public Enum WfAppState
    InitialState
    InitDmsApi
    AquireWritePermission
    CheckIsOcrInProgress
    DisplaySearchProgress
    DisplayOcrProgress
    SearchDocs
    PerformOcr
    ResetWritePermission
End Enum
End Namespace
