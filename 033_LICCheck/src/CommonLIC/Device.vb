Imports Common.VB.Classes

Namespace Global.CommonLIC.Classes

    ''' <summary>Gerät (Arbeitsplatz bzw. Terminal-Server-Benutzer), an das eine Modul-Lizenz gebunden wird.</summary>
    Public Class Device
        Public Property DeviceName As String = ""
        Public Property DeviceID As String = ""

        Public Sub Copy(pSource As Device)
            DeviceName = pSource.DeviceName
            DeviceID = pSource.DeviceID
        End Sub
    End Class

    Public Class DeviceProperties
        ''' <summary>Name dieses Rechners.</summary>
        Public Shared Function GetDeviceName() As String
            Return Environment.MachineName
        End Function
    End Class

    ''' <summary>Ein Modul auf einem Gerät (eine Registrierung).</summary>
    Public Class ModulDevice
        Public Property Device As New Device
        Public Property Modul As New Modul
    End Class

End Namespace
