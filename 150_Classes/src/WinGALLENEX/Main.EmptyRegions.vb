Imports Common.Enumerations
Imports Common.VB.Data.Entities
Imports Common.VB.Interfaces
Imports AssetManagement.Dokumentenmanagement
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Automation.Peers
Imports System.Windows.Automation.Provider
Imports Telerik.Windows.Controls.Map
Imports Common.VB.Data
Imports Geocoding.Core
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Data.PropertyGrid
Imports System.Windows.Resources
Imports ViewModels

Namespace WinGALLENEX
Partial Public Class Main
    Inherits Window
    Implements IViewStateManagerClient

#Region "Declarations"

#End Region


#Region "Constructors"



#End Region


#Region "Properties"

#End Region


#Region "Events/Delegates"

#End Region


#Region "Methods"
#Region "Funktionsleiste"

#End Region


#Region "Termin planer (links)"



#End Region


#Region "Mitarbeiterzuordnung"







#End Region


#Region "Mitarbeitertermioplaner"





#End Region


#Region "Methods > Anzeige"


#End Region


#Region "IViewStateManagerClient"

#End Region

#End Region


#Region "Eventhandlers"


#End Region
End Class




#Region "Datenhaltung"
#End Region
End Namespace
