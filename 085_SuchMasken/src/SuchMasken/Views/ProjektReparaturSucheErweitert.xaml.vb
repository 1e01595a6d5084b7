' Lets a collapsible Telerik expander control the width of the grid column it sits in. Collapsing
' stores the column's fixed pixel width in the view model's settings under the view model's
' storage key and switches the column to auto size. Expanding reads that width back or falls back
' to a third of the grid's width. Both handlers mark the event handled, do nothing before the view
' has loaded, and report any exception through the dialog service. They share one settings name,
' the grid's name plus a fixed suffix, so the two strings must stay identical.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces
Imports Common.VB.Language
Imports SuchMasken.Classes
Imports SuchMasken.ViewModels
Imports Telerik.Windows.Controls

Namespace SuchMasken.Views

    Public Class ProjektReparaturSucheErweitert
        Implements IViewStateManagerClient

#Region " Properties "

        ''' <summary>
        ''' Returns the DataContext as the view model; the handlers read Settings and StorageKey
        ''' from it, so it must have been set to that type before an expander event fires.
        ''' </summary>
        Private ReadOnly Property VM As ProjektReparaturSucheErweitertViewModel
            Get
                Return Me.DataContext
            End Get
        End Property

        Private ReadOnly Property VSM As ViewStateManager Implements IViewStateManagerClient.VSM
            Get
                Return Me.FindResource("VSM")
            End Get
        End Property


#End Region ' Properties

#Region " EventHandlers "

        Private Sub Evt_radexpProjektPos_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpProjektPos.Collapsed

            Try
                e.Handled = True
                If Not Me.IsLoaded Then Exit Sub

                Dim intCol = Grid.GetColumn(radexpProjektPos)
                Dim objColDef = grdMain.ColumnDefinitions(intCol)
                If objColDef.Width.IsAbsolute Then
                    ' Only an absolute width is saved; for a star or auto width nothing is written
                    ' and any earlier stored value stays in place.
                    VM.Settings.WriteSetting(VM.StorageKey, grdMain.Name & "_ExpandedPrjPosWidth", objColDef.Width.Value)
                End If
                ' Auto sizing lets the column shrink to the size of the collapsed expander.
                objColDef.Width = GridLength.Auto
            Catch ex As Exception
                CType(DialogService.Instance, IDialogServiceBase).ShowErr(ex)
            End Try
        End Sub

        Private Sub Evt_radexpProjektPos_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpProjektPos.Expanded

            Try
                e.Handled = True
                If Not Me.IsLoaded Then Exit Sub

                Dim intCol = Grid.GetColumn(radexpProjektPos)
                Dim objColDef = grdMain.ColumnDefinitions(intCol)
                ' Restores a width only when the column is auto, as after a collapse; a width that
                ' is already fixed is left untouched.
                If objColDef.Width.IsAuto Then
                    ' When no width has been saved, the read returns Nothing and the fallback is
                    ' used, e.g. a grid 900 pixels wide gives a column of 300.
                    Dim dblWidth As Double = CDbl(If(VM.Settings.ReadSetting(VM.StorageKey, grdMain.Name & "_ExpandedPrjPosWidth", GetType(Double)),
                                                     grdMain.ActualWidth / 3))
                    objColDef.Width = New GridLength(dblWidth)
                End If
            Catch ex As Exception
                CType(DialogService.Instance, IDialogServiceBase).ShowErr(ex)
            End Try
        End Sub


#End Region ' EventHandlers

    End Class

End Namespace
