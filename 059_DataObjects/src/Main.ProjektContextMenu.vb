Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports System.Windows
Imports System.Windows.Ink
Imports Calvario.AppLicenseCheck.Contract
Imports Telerik.Windows
Imports CommonPlanBZP.DataObjects

Imports Common.VB.BaseClasses

Partial Public Class Main

    Inherits System.Windows.Window

#Region "Sonstige Sub's"

    ''' <summary>
    ''' No view raises a NewWindow event; nothing calls this refresh.
    ''' </summary>
    Private Sub NewWindowProjekte(sender As Object, e As EventArgs)
        UpdateLayoutPlanung()
    End Sub

#Region "Kontextmenü Projekte"

    ''' <summary>
    ''' The menu's edit and delete items are handled by Event_radmnuitmProjektContextMenu_Click,
    ''' which opens the edit dialog or asks before deleting; these two are not wired to them.
    ''' </summary>
    Private Sub radmnuitmBearbeiten_Click(sender As Object, e As EventArgs)
        Call ProjektBearbeiten()
    End Sub

    ''' <summary>
    ''' The context menu item is passed on as sender, so ProjektDelete sees the menu item rather
    ''' than the grid row it was opened on.
    ''' </summary>
    Private Sub radmnuitmLöschen_Click(sender As Object, e As EventArgs)
        ProjektDelete(sender, e)
    End Sub

    ''' <summary>
    ''' The views' delete requests (ProjektDeleteWithFeedback) reach ProjektDelete through the
    ''' AddHandler calls in New; no view raises a ProjektDeleteRequest event.
    ''' </summary>
    Private Sub Projekt_DeleteRequest(sender As Object, e As EventArgs)
        ProjektDelete(sender, e)
    End Sub

#End Region

#End Region

End Class
