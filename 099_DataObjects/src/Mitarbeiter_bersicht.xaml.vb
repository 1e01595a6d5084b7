''' <summary>
''' Declares the MitarbeiterÜbersicht class with no members of its own.
''' </summary>
Public Class MitarbeiterÜbersicht


End Class
