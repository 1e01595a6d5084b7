Namespace My
    ''' <summary>
    ''' The user settings that the program reads: StartTimeScheduler = the time the appointments' time ruler scrolls to.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("07:00:00")>
        Public Property StartTimeScheduler() As TimeSpan
            Get
                Return CType(Me("StartTimeScheduler"), TimeSpan)
            End Get
            Set(value As TimeSpan)
                Me("StartTimeScheduler") = value
            End Set
        End Property
    End Class
End Namespace
