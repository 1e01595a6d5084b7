Namespace ViewModels
    ''' <summary>The day a planning command works up to (command parameter of WocheFuellen in WinGALLENEX's Main.xaml).</summary>
    Public Enum DayType
        Monday
        Tuesday
        Wednesday
        Thursday
        Friday
        Saturday
        Sunday
    End Enum
End Namespace
