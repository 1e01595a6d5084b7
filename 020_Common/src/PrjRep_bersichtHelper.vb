''' <summary>
''' Shared properties keep one process-wide IsProjekt flag and PrjRepNr string for all callers.
''' </summary>
Friend Class PrjRepÜbersichtHelper
	Shared Property IsProjekt As Boolean
	Shared Property PrjRepNr As String
End Class
