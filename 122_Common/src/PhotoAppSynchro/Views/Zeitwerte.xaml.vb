Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities
Imports Common.VB.Interfaces
Imports Common.VB.Classes.ViewStateManager
Imports PhotoAppSynchro.DataObjects
Imports PhotoAppSynchro.ViewModels
Imports Log.Log
Imports Common.VB
Imports SQL_DB_Interface.SqlDatenSatz
Imports System.Data.SqlTypes
Imports Telerik.Windows.Controls.GridView
Imports Common.VB.Classes
Imports System.Windows.Threading

Namespace PhotoAppSynchro.Views
' ReSharper disable InconsistentNaming
Partial Public Class Zeitwerte
    Inherits System.Windows.Window
    Implements IViewStateManagerClient

End Class
' ReSharper restore InconsistentNaming
End Namespace
