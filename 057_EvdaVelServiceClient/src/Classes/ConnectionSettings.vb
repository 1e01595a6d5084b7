Namespace Classes
    ''' <summary>
    ''' Connection to the EvdaVel cloud database. Its setting: the environment variable
    ''' EvdaVelWebServerConnectionString of the process (a host may also set the property).
    ''' </summary>
    Public Class ConnectionSettings
        Public Shared Property WebServerConnectionString As String = Environment.GetEnvironmentVariable("EvdaVelWebServerConnectionString")
    End Class
End Namespace
