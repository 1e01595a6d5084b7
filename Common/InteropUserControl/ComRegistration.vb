' Writes and removes a type's HKEY_CLASSES_ROOT\CLSID key; both subs build the key name from
' t.GUID in braced "B" form, so UnregisterControl deletes exactly the tree RegisterControl
' created.
Imports Microsoft.Win32

''' <summary>
''' The registry entries that make a COM-registered class an ActiveX control (called by the classes'
''' ComRegisterFunction / ComUnregisterFunction when regasm registers the assembly).
''' </summary>
Public Module ComRegistration

    Public Sub RegisterControl(t As Type, Optional bitmapId As Integer = 101)
        Using clsid = Registry.ClassesRoot.CreateSubKey("CLSID\" & t.GUID.ToString("B"))
            clsid.CreateSubKey("Control").Close()
            Using misc = clsid.CreateSubKey("MiscStatus")
                misc.SetValue("", "131457")
            End Using
            Using bitmap = clsid.CreateSubKey("ToolboxBitmap32")
                ' The value is the assembly's file path, a comma and the resource id, e.g.
                ' "...\Ctl.dll, 101" with the default bitmapId.
                bitmap.SetValue("", t.Assembly.Location & ", " & bitmapId)
            End Using
            Using typeLib = clsid.CreateSubKey("TypeLib")
                typeLib.SetValue("", Runtime.InteropServices.Marshal.GetTypeLibGuidForAssembly(t.Assembly).ToString("B"))
            End Using
            Dim version = t.Assembly.GetName().Version
            Using ver = clsid.CreateSubKey("Version")
                ver.SetValue("", version.Major & "." & version.Minor)
            End Using
        End Using
    End Sub

    Public Sub UnregisterControl(t As Type)
        ' With False, a missing key raises no error.
        Registry.ClassesRoot.DeleteSubKeyTree("CLSID\" & t.GUID.ToString("B"), False)
    End Sub

End Module
