' Remembers the height of the options expander row in the address search view. Collapsing stores
' the row's pixel height in the view model's settings and sets the row to Auto; expanding restores
' the stored height or a quarter of the grid height.
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows
Imports SuchMasken.Classes

Namespace SuchMasken.Views


	''' <summary>
	''' Interaktionslogik für AdressSuche.xaml
	''' </summary>
	Partial Public Class AdressSuche : Implements IViewStateManagerClient


#Region " Properties "

		Private ReadOnly Property VM As ViewModels.AdressSucheViewModel
			Get
				' DirectCast fails with InvalidCastException when DataContext holds another type;
				' inside the handlers any such failure ends in the Catch and is shown as an error
				' dialog.
				Return DirectCast(Me.DataContext, ViewModels.AdressSucheViewModel)
			End Get
		End Property

		''' <summary>
		''' Gibt den ViewStateManager dieser View zurück
		''' </summary>
		Private ReadOnly Property VSM As  Common.VB.Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
			Get
				Return DirectCast(Me.FindResource("VSM"), Common.VB.Classes.ViewStateManager.ViewStateManager)
			End Get
		End Property

#End Region


#Region " Event Handler "


		Private Sub Evt_radexpOptionen_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpOptionen.Collapsed
			Try
				e.Handled = True
				' Toggles before the view is loaded are ignored, so they neither overwrite the
				' stored height nor change the row.
				If Me.IsLoaded = False Then Exit Sub

				Dim intRow As Integer = Grid.GetRow(Me.radexpOptionen)

				Dim rdExpand = Me.grdMain.RowDefinitions(intRow)
				' Only a pixel height is stored; a row that is Auto or Star writes nothing and
				' keeps any earlier stored value.
				If rdExpand.Height.IsAbsolute Then
					Me.VM.Settings.WriteSetting(Me.VM.StorageKey, Me.grdMain.Name & "_ExpandedOptionsHeight", rdExpand.Height.Value)
				End If

				rdExpand.Height = GridLength.Auto
				rdExpand = Nothing

			Catch ex As Exception
				DirectCast(DialogService.Instance, IDialogServiceBase).ShowErr(ex, "", MsgButton.OK)
			End Try

		End Sub

		Private Sub Evt_radexpOptionen_Expanded(sender As Object, e As RadRoutedEventArgs) Handles radexpOptionen.Expanded
			Try
				e.Handled = True
				If Me.IsLoaded = False Then Exit Sub

				Dim intRow As Integer = Grid.GetRow(Me.radexpOptionen)

				Dim rdExpand = Me.grdMain.RowDefinitions(intRow)
				If rdExpand.Height.IsAuto Then
					' If the setting read yields Nothing, the If operator falls back to a quarter
					' of the grid's current height, e.g. 800 pixels gives a 200-pixel row.
					Dim dblExpandSiteHeight As Double = CDbl(If(Me.VM.Settings.ReadSetting(Me.VM.StorageKey, Me.grdMain.Name & "_ExpandedOptionsHeight", GetType(Double)), Me.grdMain.ActualHeight / 4))

					rdExpand.Height = New GridLength(dblExpandSiteHeight)
				End If

				rdExpand = Nothing

			Catch ex As Exception
				DirectCast(DialogService.Instance, IDialogServiceBase).ShowErr(ex, "", MsgButton.OK)
			End Try

		End Sub

#End Region


	End Class


End Namespace
