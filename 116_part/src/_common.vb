' Declares the callback signature for control events and the form contract PrjVorForm implements
' for event forwarding and property access.
Option Explicit On
Option Strict On

Public Delegate Sub ControlEventDelegate(controlName As String, controlType As String, eventType As String, eventData As Object)

Friend Interface ICodexForm
    Event ControlEvent As ControlEventDelegate

    Function GetCtlPropVal(controlName As String, propertyName As String) As Object
    Function SetCtlPropVal(controlName As String, propertyName As String, propertyValue As Object) As Boolean
End Interface
