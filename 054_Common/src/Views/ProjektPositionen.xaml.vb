' Empty code-behind class for the ProjektPositionen view, adding no logic.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports ViewModels

Namespace Views
Public Class ProjektPositionen

End Class
End Namespace
