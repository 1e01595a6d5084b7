' Code-behind of the extended address search view: on load it puts keyboard focus into the search
' text box of the embedded address search control, and it remembers the width of the right-hand
' expander column. Collapsing saves the column's pixel width under the view model's StorageKey and
' sets the column to Auto; expanding restores the saved width or a third of the grid width.
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows
Imports SuchMasken.Classes

Namespace SuchMasken.Views


	''' <summary>
	''' Interaktionslogik für AdressSucheErweitert.xaml
	''' </summary>
	Partial Public Class AdressSucheErweitert : Implements IViewStateManagerClient


#Region " Properties "

		''' <summary>
		''' Gibt das ViewModel dieser View zurück
		''' </summary>
		Private ReadOnly Property VM As ViewModels.AdressSucheErweitertViewModel
			Get
				Return DirectCast(Me.DataContext, ViewModels.AdressSucheErweitertViewModel)
			End Get
		End Property

		''' <summary>
		''' Implementiert IViewStateManagerClient
		''' </summary>
		Private ReadOnly Property VSM As  Common.VB.Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
			Get
				Return DirectCast(Me.FindResource("VSM"), Common.VB.Classes.ViewStateManager.ViewStateManager)
			End Get
		End Property

#End Region



#Region " Event-Handler "

		Private Sub Evt_AdressSucheErweitert_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
			Try
				' This reaches through the embedded control's find list control to its text box,
				' so renaming either named element in markup breaks this line.
				Me.ucAdressSuche.fluc.txtSuchbegriff.Focus()
			Catch ex As Exception
				DirectCast(DialogService.Instance, IDialogServiceBase).ShowErr(ex, "", MsgButton.OK)
			End Try
		End Sub


		Private Sub Evt_radexpRightArea_Collapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpRightArea.Collapsed
			Try
				' Marking the event handled stops the routed Collapsed event from bubbling further
				' up the element tree.
				e.Handled = True
				If Me.IsLoaded = False Then Exit Sub

				Dim intCol As Integer = Grid.GetColumn(Me.radexpRightArea)

				Dim cdExpand = Me.grdMain.ColumnDefinitions(intCol)
				If cdExpand.Width.IsAbsolute Then
					Me.VM.Settings.WriteSetting(Me.VM.StorageKey, Me.grdMain.Name & "_ExpandedRightAreaWidth", cdExpand.Width.Value)
				End If

				cdExpand.Width = GridLength.Auto
				cdExpand = Nothing

			Catch ex As Exception
				DirectCast(DialogService.Instance, IDialogServiceBase).ShowErr(ex, "", MsgButton.OK)
			End Try
		End Sub

		Private Sub Evt_radexpRightArea_Expanded(sender As Object, e As RadRoutedEventArgs) Handles radexpRightArea.Expanded
			Try
				e.Handled = True
				If Me.IsLoaded = False Then Exit Sub

				Dim intCol As Integer = Grid.GetColumn(Me.radexpRightArea)

				Dim cdExpand = Me.grdMain.ColumnDefinitions(intCol)
				If cdExpand.Width.IsAuto Then
					' Despite its name the variable holds a column width: the stored width or,
					' when the setting read yields Nothing, a third of the grid's current width,
					' e.g. 900 pixels gives 300.
					Dim dblExpandSiteHeight As Double = CDbl(If(Me.VM.Settings.ReadSetting(Me.VM.StorageKey, Me.grdMain.Name & "_ExpandedRightAreaWidth", GetType(Double)), Me.grdMain.ActualWidth / 3))

					cdExpand.Width = New GridLength(dblExpandSiteHeight)
				End If

				cdExpand = Nothing

			Catch ex As Exception
				DirectCast(DialogService.Instance, IDialogServiceBase).ShowErr(ex, "", MsgButton.OK)
			End Try

		End Sub

#End Region

	End Class


End Namespace
