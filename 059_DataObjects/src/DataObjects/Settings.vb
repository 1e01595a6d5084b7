' Keeps process-wide state as Shared auto-properties of the partial AppSettings class. Any code
' can read or replace the flags, the employee and grid column lists and the planning data object
' without holding an instance, and every window sees the same values.
Imports System.Runtime.CompilerServices
Imports Common.VB.Classes
Imports CommonPlanBZP
Imports LIC_Check_Interfaces
Imports System.Windows


    Partial Public Class AppSettings

#Region "Members"

#End Region

#Region "Properties"


        Public Shared Property SettingsLoaded As Boolean
        Public Shared Property RegisterChanges As Boolean
        Public Shared Property DoSortMitarbeiterPosition As Boolean
        Public Shared Property MitarbeiterList As List(Of DataObjectMitarbeiter)

        Public Shared Property GridViewColumns As List(Of DataObjectColumn)

        Public Shared Property PlanBZPData As DataObjectPlanBZPData


#End Region

    End Class

    Public Module SettingsExtension

#Region "Members"


#End Region

#Region "Extension methods"

#End Region

    End Module

