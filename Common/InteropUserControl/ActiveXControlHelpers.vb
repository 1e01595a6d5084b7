Imports System.Drawing

''' <summary>
''' Colour conversion and focus handling shared by the ActiveX UserControls: COM hosts pass colours as OLE colour
''' integers and see only the control's own focus events.
''' </summary>
Public Module ActiveXControlHelpers

    Public Function GetColorFromOleColor(oleColor As Integer) As Color
        Return ColorTranslator.FromOle(oleColor)
    End Function

    Public Function GetOleColorFromColor(color As Color) As Integer
        Return ColorTranslator.ToOle(color)
    End Function

    ''' <summary>
    ''' When the control as a whole has lost the focus, its last active child is let go, so that the host's next
    ''' activation starts at the first child again.
    ''' </summary>
    Public Sub HandleFocus(f As UserControl)
        If Not f.ContainsFocus Then f.ActiveControl = Nothing
    End Sub

    ''' <summary>
    ''' Hands the LostFocus of a control and of every child (also those added later) to the handler.
    ''' </summary>
    Public Sub WireUpHandlers(ctl As Control, handler As EventHandler)
        If ctl Is Nothing Then Return
        AddHandler ctl.LostFocus, handler
        AddHandler ctl.ControlAdded, Sub(sender, e) WireUpHandlers(e.Control, handler)
        For Each child As Control In ctl.Controls
            WireUpHandlers(child, handler)
        Next
    End Sub

End Module
