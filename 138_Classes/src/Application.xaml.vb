''' <summary>
''' Application class for the WPF program; it adds no members.
''' </summary>
Class Application

End Class
