''' <summary>
''' https://www.bingmapsportal.com/ -> Dashboard
''' </summary>
Public NotInheritable Class BingMapHelper
    ''' <summary>
    ''' Bing Maps key. It is a Const, so callers embed the value when they are built.
    ''' </summary>
    Public Const VEKey = "YOUR_BING_MAPS_KEY"
End Class
