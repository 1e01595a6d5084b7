' Declares a COM-visible severity enumeration whose members take their numeric values from
' TraceEventType, so a value converts to that type without a lookup.
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Namespace CdLog
<ComVisible(True)>
Public Enum EnumSeverity
    Critical = TraceEventType.Critical
    [Error] = TraceEventType.Error
    Warning = TraceEventType.Warning
    Information = TraceEventType.Information
    Verbose = TraceEventType.Verbose
    ''' <summary>
    ''' Start through Transfer are TraceEventType's activity-tracing events rather than severity
    ''' levels.
    ''' </summary>
    Start = TraceEventType.Start
    [Stop] = TraceEventType.Stop
    Suspend = TraceEventType.Suspend
    [Resume] = TraceEventType.Resume
    Transfer = TraceEventType.Transfer
End Enum
End Namespace
