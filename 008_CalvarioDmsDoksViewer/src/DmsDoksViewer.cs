/*
 * Shows documents from a document-management store as tiles in a TileView control. Once SqlServer,
 * SqlUser and SqlPassword are all non-empty, the shared _dokuMan instance is initialized with
 * them. Setting SqlDoksFilterCond then loads the matching documents through DmsDoksLoader, which
 * uses that same instance, on a background thread, and SetDoks replaces the tile collection. Each
 * SetDoks rewires mouse and state handlers on the tile containers. The state handler records the
 * maximized document in _maximizedDokIndex, and the previous/next buttons read it to move the
 * maximized tile with wraparound.
 */
using Dokumentenmanagement.API;
using Calvario.DmsDoksViewer.Helpers;
using Calvario.DmsDoksViewer.Converters;
using Calvario.DmsDoksViewer.Models;
using Calvario.DmsDoksViewer.Properties;
using Syncfusion.Windows.Controls.Notification;
using Syncfusion.Windows.Shared;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Controls;

using System.Windows.Controls.Primitives;

namespace Calvario.DmsDoksViewer
{
	/// <summary>
	/// Interaction logic for DmsDoksViewer.xaml
	/// </summary>
	public partial class DmsDoksViewer : System.Windows.Controls.UserControl
	{
		#region DependencyProperties
		/// <summary>
		/// Its default is the empty string, and it shares its changed callback with SqlUser and
		/// SqlPassword.
		/// </summary>
		public static readonly DependencyProperty SqlServerProperty = DependencyProperty.Register(
			name: nameof(SqlServer),
			propertyType: typeof(string),
			ownerType: typeof(DmsDoksViewer),
			typeMetadata: new PropertyMetadata(defaultValue: "", propertyChangedCallback: OnSqlServerPropertyChanged)
		);
		#endregion

		#region Properties
		public string SqlServer
		{
			get { return (string)GetValue(SqlServerProperty); }
			set { SetValue(SqlServerProperty, value); }
		}
		#endregion

		#region methods
		/// <summary>
		/// Shared by all three connection properties. Init runs only when all three are non-empty,
		/// so it does not matter in which order they are set: the first two changes do nothing and
		/// the third triggers Init. Any later change to one of them runs Init again with the
		/// current values.
		/// </summary>
		private static void OnSqlServerPropertyChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
		{
			var _this = (DmsDoksViewer)d;

			if (!string.IsNullOrEmpty(_this.SqlServer) &&
				!string.IsNullOrEmpty(_this.SqlUser) &&
				!string.IsNullOrEmpty(_this.SqlPassword))
			{
				_this._dokuMan.Init(
					dbServerName: _this.SqlServer,
					dbUserName: _this.SqlUser,
					dbPassword: _this.SqlPassword,
					angemeldeterUser: "",
					velvelorBenutzerNr: 0,
					appName: nameof(DmsDoksViewer));
			}
		}
		#endregion

		#region DependencyProperties
		/// <summary>
		/// Shares OnSqlServerPropertyChanged, so changing the user can trigger Init.
		/// </summary>
		public static readonly DependencyProperty SqlUserProperty = DependencyProperty.Register(
			name: nameof(SqlUser),
			propertyType: typeof(string),
			ownerType: typeof(DmsDoksViewer),
			typeMetadata: new PropertyMetadata(defaultValue: "", propertyChangedCallback: OnSqlServerPropertyChanged)
		);
		#endregion

		#region Properties
		public string SqlUser
		{
			get { return (string)GetValue(SqlUserProperty); }
			set { SetValue(SqlUserProperty, value); }
		}
		#endregion

		#region DependencyProperties
		/// <summary>
		/// Shares OnSqlServerPropertyChanged as well; its default is the empty string, like the
		/// other two.
		/// </summary>
		public static readonly DependencyProperty SqlPasswordProperty = DependencyProperty.Register(
			name: nameof(SqlPassword),
			propertyType: typeof(string),
			ownerType: typeof(DmsDoksViewer),
			typeMetadata: new PropertyMetadata(defaultValue: "", propertyChangedCallback: OnSqlServerPropertyChanged)
		);
		#endregion

		#region Properties
		public string SqlPassword
		{
			get { return (string)GetValue(SqlPasswordProperty); }
			set { SetValue(SqlPasswordProperty, value); }
		}
		#endregion

		#region DependencyProperties
		/// <summary>
		/// The text is passed unchanged as the SQL filter to the loader's query; an empty value
		/// clears the tiles.
		/// </summary>
		public static readonly DependencyProperty SqlDoksFilterCondProperty = DependencyProperty.Register(
			name: nameof(SqlDoksFilterCond),
			propertyType: typeof(string),
			ownerType: typeof(DmsDoksViewer),
			typeMetadata: new PropertyMetadata(defaultValue: "", propertyChangedCallback: OnSqlDoksFilterCondPropertyChanged)
		);
		#endregion

		#region Properties
		public string SqlDoksFilterCond
		{
			get { return (string)GetValue(SqlDoksFilterCondProperty); }
			set { SetValue(SqlDoksFilterCondProperty, value); }
		}
		#endregion

		#region methods
		/// <summary>
		/// This is async void because a property-changed callback cannot return a Task; an
		/// exception thrown by LoadDoksAsync cannot be caught by whoever set the property, so it
		/// is caught and traced here.
		/// </summary>
		private static async void OnSqlDoksFilterCondPropertyChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
		{
			var _this = (DmsDoksViewer)d;
			try
			{
				await _this.LoadDoksAsync(_this.SqlDoksFilterCond);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Trace.WriteLine(ex);
			}
		}
		#endregion

		#region methods
		private async System.Threading.Tasks.Task LoadDoksAsync(string sqlDoksFilterCond)
		{
			// The busy indicator covers the whole load, and the finally block clears it even when
			// the query throws.
			busyIndicator.IsBusy = true;
			try
			{
				// cancel the asynchronous operation if it is running
				_cancelTokenSource.Cancel();

				// A fresh source for every call means the token given to the loader below belongs
				// to this call only. The Cancel just above makes an earlier load return null,
				// which the null test discards, so only the newest filter's result reaches the
				// tiles.
				_cancelTokenSource = new CancellationTokenSource();
				if (string.IsNullOrEmpty(sqlDoksFilterCond))
				{
					// no filter used -> clear TileView
					SetDoks(null);
				}
				else
				{
					var doks = await _doksLoader.LoadDmsDoksAsync(sqlDoksFilterCond, _cancelTokenSource.Token);
					// Null means this load was cancelled by a newer one, so the current tiles are
					// left as they are.
					if (doks != null)
					{
						SetDoks(doks);
					}
				}
			}
			finally
			{
				busyIndicator.IsBusy = false;
			}
		}
		#endregion

		#region fields
		private readonly IDokumentenmanagement _dokuMan;
		private readonly DmsDoksLoader _doksLoader;
		/// <summary>
		/// Holds the Index of the document whose tile is maximized, or -1 when none has been
		/// recorded since the last SetDoks.
		/// </summary>
		private int _maximizedDokIndex;
		/// <summary>
		/// The containers that currently have handlers attached; SetDoks detaches these before it
		/// looks up the new set.
		/// </summary>
		private List<TileViewItem> _tileViewItems;
		private CancellationTokenSource _cancelTokenSource;
		#endregion

		#region Properties
		/// <summary>
		/// Relies on the ObservableCollection assigned in the constructor; the cast fails if
		/// ItemsSource is ever set to another collection type.
		/// </summary>
		private System.Collections.ObjectModel.ObservableCollection<DmsDok> Doks
		{
			get { return (System.Collections.ObjectModel.ObservableCollection<DmsDok>)this.tileViewControl.ItemsSource; }
		}
		#endregion

		#region constructors
		public DmsDoksViewer()
		{
			InitializeComponent();

			// The same instance goes to the loader and to Init, so the connection set through the
			// properties is the one the queries use.
			_dokuMan = DokumentenmanagementFactory.Create();

			_doksLoader = new DmsDoksLoader(_dokuMan);
			_maximizedDokIndex = -1;
			_tileViewItems = new List<TileViewItem>();
			this.tileViewControl.ItemsSource = new System.Collections.ObjectModel.ObservableCollection<DmsDok>();
			// Created up front so the first LoadDoksAsync has a source to cancel.
			_cancelTokenSource = new CancellationTokenSource();
		}
		#endregion

		#region methods
		private void SetDoks(List<DmsDok> doks)
		{
			// Handlers come off the old containers first, so a container that reappears in the new
			// lookup is not wired twice.
			foreach (TileViewItem tileViewItem in _tileViewItems)
			{
				tileViewItem.PreviewMouseLeftButtonDown -= new System.Windows.Input.MouseButtonEventHandler(TileViewItem_PreviewMouseLeftButtonDown);
				tileViewItem.StateChanged -= new TileViewItem.TileViewEventHandler(TileViewItem_StateChanged);
			}

			// A new item set has no maximized tile yet, so navigation starts again from the ends.
			_maximizedDokIndex = -1;
			Doks.Clear();
			if (doks != null)
			{
				// The loader numbers documents 0, 1, 2… in list order, so each Index equals the
				// item's position in Doks.
				doks.ForEach(x => Doks.Add(x));
			}

			// The tiles are looked up again in the visual tree because the item containers change
			// with the collection; the layout is updated first so the new containers exist here.
			this.tileViewControl.UpdateLayout();
			_tileViewItems = UIHelper.FindVisualChildren<TileViewItem>(this.tileViewControl).ToList();

			foreach (TileViewItem tileViewItem in _tileViewItems)
			{
				tileViewItem.PreviewMouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(TileViewItem_PreviewMouseLeftButtonDown);
				tileViewItem.StateChanged += new TileViewItem.TileViewEventHandler(TileViewItem_StateChanged);
			}
		}
		#endregion

		#region methods
		/// <summary>
		/// Clicking a tile cycles its state. A Normal or Minimized tile is maximized. A Maximized
		/// tile returns to Normal, except when it is the only document: then the whole view is
		/// rebuilt instead. A Hidden tile is left alone.
		/// </summary>
		private void TileViewItem_PreviewMouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
		{
			// Minimize/Maximize handling
			var tileViewItem = (TileViewItem)sender;

			switch (tileViewItem.TileViewItemState)
			{
				case TileViewItemState.Normal:
					// maximize it
					tileViewItem.TileViewItemState = TileViewItemState.Maximized;
					break;
				case TileViewItemState.Maximized:
					// restore it
					if (Doks.Count == 1)
					{
						// last one
						// -> refresh
						SetDoks(Doks.ToList());
						// SetDoks with the same list reattaches handlers on fresh containers and
						// resets _maximizedDokIndex to -1.
						return;	// event handling ends here because the view is refreshed
					}
					else
					{
						tileViewItem.TileViewItemState = TileViewItemState.Normal;
					}
					break;
				case TileViewItemState.Minimized:
					// maximize it
					tileViewItem.TileViewItemState = TileViewItemState.Maximized;
					break;
				case TileViewItemState.Hidden:
					break;
			}
		}
		#endregion

		#region methods
		/// <summary>
		/// Only the Maximized case updates _maximizedDokIndex. Restoring a tile to Normal keeps the
		/// old value, so the buttons move on from the last maximized document.
		/// </summary>
		private void TileViewItem_StateChanged(object sender, TileViewEventArgs e)
		{
			// Maximized Dok identifizieren
			var tileViewItem = (TileViewItem)sender;
			switch (tileViewItem.TileViewItemState)
			{
				case TileViewItemState.Normal:
					break;
				case TileViewItemState.Maximized:
					// The tile's DataContext is the DmsDok it shows, so the index comes straight
					// from the bound item.
					_maximizedDokIndex = ((DmsDok)tileViewItem.DataContext).Index;
					break;
				case TileViewItemState.Minimized:
					break;
				case TileViewItemState.Hidden:
					break;
			}
		}
		#endregion

		#region methods
		/// <summary>
		/// Returns null when no document has that Index, or when its container is not among the
		/// wired _tileViewItems.
		/// </summary>
		private TileViewItem GetTileViewItemByDokIndex(int dokIndex)
		{
			TileViewItem tileViewItem = null;
			var dok = Doks.FirstOrDefault(x => x.Index == dokIndex);
			if (dok != null)
			{
				tileViewItem = _tileViewItems.FirstOrDefault(x => x.DataContext == dok);
			}
			return tileViewItem;
		}
		#endregion

		#region methods
		private void btnPrev_Click(object sender, RoutedEventArgs e)
		{
			var doksCount = Doks.Count;
			int maximizedDokIndexPrev;
			// Wraps backwards. With 5 documents, an index of -1 or 0 gives 4, and 3 gives 2. With
			// no documents, 0 − 1 = −1 fails the check below, and nothing happens.
			if (_maximizedDokIndex <= 0)
			{
				maximizedDokIndexPrev = doksCount - 1;
			}
			else
			{
				maximizedDokIndexPrev = _maximizedDokIndex - 1;
			}
			if (maximizedDokIndexPrev >= 0)
			{
				var tileViewItem = GetTileViewItemByDokIndex(maximizedDokIndexPrev);
				if (tileViewItem != null)
				{
					tileViewItem.TileViewItemState = TileViewItemState.Maximized;
				}
			}
		}
		#endregion

		#region methods
		private void btnNext_Click(object sender, RoutedEventArgs e)
		{
			var doksCount = Doks.Count;
			int maximizedDokIndexNext;
			// Wraps forwards. With 5 documents, an index of 4 gives 0, -1 gives 0, and 2 gives 3.
			// With no documents, -1 >= -1 gives 0, which fails the count check, and nothing
			// happens.
			if (_maximizedDokIndex >= doksCount - 1)
			{
				maximizedDokIndexNext = 0;
			}
			else
			{
				maximizedDokIndexNext = _maximizedDokIndex + 1;
			}
			if (maximizedDokIndexNext < doksCount)
			{
				var tileViewItem = GetTileViewItemByDokIndex(maximizedDokIndexNext);
				if (tileViewItem != null)
				{
					tileViewItem.TileViewItemState = TileViewItemState.Maximized;
				}
			}
		}
		#endregion
	}
}
