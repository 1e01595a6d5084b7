''' <summary>
''' Holds only one member, the constant key string VEKey.
''' </summary>
Public NotInheritable Class BingMapHelper
    Public Const VEKey As String = "YOUR_BING_MAPS_KEY"

End Class
