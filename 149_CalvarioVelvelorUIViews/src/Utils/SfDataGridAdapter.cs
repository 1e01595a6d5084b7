using Calvario.Velvelor.UI.Views.Contract;
using Syncfusion.UI.Xaml.Grid;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Threading;
using Calvario.Velvelor.UI.Views.Contract.DataClasses;
using Calvario.Velvelor.UI.Views.Contract.Events;
using Syncfusion.UI.Xaml.ScrollAxis;

namespace Calvario.Velvelor.UI.Views.Utils
{
	/// <summary>
	/// Wraps one SfDataGrid whose rows are always the adapter's own DataRow objects; row indices
	/// used by callers are positions in DataRows, and column indices are positions in the grid's
	/// Columns collection.
	/// </summary>
	public class SfDataGridAdapter : IDataGridAdapter, IDataGrid
	{
		private readonly SfDataGrid DataGrid;

		public string CtlName => DataGrid.Name;

		public int RowsCount => DataRows.Count;

		public bool EventsEnabled { get; set; } = true;

		/// <summary>
		/// Zero-based index of the selected row. -1 if no row is selected.
		/// </summary>
		public int SelectedRow
		{
			get => DataGrid.SelectedIndex;
			set
			{
				// An out-of-range value clears the selection instead of throwing, e.g. setting 5
				// on a 3-row grid selects nothing.
				bool isValid = IsRowIndexValid(value);

				// Assign value to selected row.
				DataGrid.SelectedIndex = isValid ? value : -1;
			}
		}


		/// <summary>
		/// Focused cell in the Form.
		/// </summary>        
		public CellCoord FocusedCell
        {
            get
            {
                // Get focused cell from the form, null if no focused cell.
				var gridCellInfo = DataGrid.CurrentCellInfo;
				if (gridCellInfo != null)
                {
					// The grid's internal row index counts header rows, so it is resolved from the
					// row's data item rather than read directly.
					int rowIndex = DataRows.IndexOf(gridCellInfo.RowData as DataRow);
					int colIndex = DataGrid.Columns.IndexOf(gridCellInfo.Column);

                    return new CellCoord(rowIndex, colIndex);
                }
                else
                    return null;
            }
            set
            {
                // Set focused cell to the foucsed Form.
                CellCoord cell = value;
                if (cell != null)
                {
                    // Validate specified index.
                    int rowIndex = cell.RowIndex;
                    int colIndex = cell.ColIndex;
                    // Invalid coordinates are ignored silently, leaving focus where it was.
                    if (IsRowIndexValid(rowIndex) && IsColIndexValid(colIndex))
                    {
						var rowColIndex = new RowColumnIndex(GridIndexResolver.ResolveToRowIndex(DataGrid, DataRows[rowIndex]), colIndex);
						
						// Move focus to the specified cell.
						DataGrid.MoveCurrentCell(rowColIndex, scrollIntoView: true);
                    }
                }
            }
        }


        /// <summary>
        /// Grid Data Rows collection.
        /// </summary>
        private readonly ObservableCollection<DataRow> DataRows = new ObservableCollection<DataRow>();

        /// <summary>
        /// Occurs when a control event is raised.
        /// </summary>
        public event EventHandler<ControlEventEventArgs> ControlEvent;

        public SfDataGridAdapter(SfDataGrid dataGrid)
        {
            DataGrid = dataGrid;

            // Set MappingName for each Column.
            for (int colIndex = 0; colIndex < DataGrid.Columns.Count; colIndex++)
            {
				// Column bindings rely on this naming: the grid column at position N is bound to
				// the DataRow property "ColN", so grid column order and property index must match.
				// Columns added after construction get no mapping name here.
				DataGrid.Columns[colIndex].MappingName = $"Col{colIndex}";
			}


            // Bind ItemsSource to the very single DataRows collection.
            DataGrid.ItemsSource = DataRows;

            // Subscribe before any row exists so the first AddRow already raises "RowAdded"; the
            // grid itself is bound to the same collection, so grid rows follow its order.
            DataRows.CollectionChanged += Evt_DataRows_CollectionChanged;

            DataGrid.SelectionChanged += Evt_DataGrid_SelectionChanged;
            DataGrid.CurrentCellActivated += Evt_DataGrid_CurrentCellActivated;
        }

        private void RaiseControlEvent(string eventType, object eventData)
        {
            // With EventsEnabled false, events are dropped, not queued; nothing is replayed when
            // they are re-enabled.
            if (EventsEnabled)
            {
                ControlEvent?.Invoke(
                        this,
                        new ControlEventEventArgs(DataGrid.Name, "DataGrid", eventType, eventData)
                );
            }
        }


        /// <summary>
        /// Raise "Row selected" event when the row is selected from UI.
        /// </summary>        
        /// <remarks>
        /// Triggered not only by user actions but also when any code sets SelectedIndex.
        /// </remarks>
        private void Evt_DataGrid_SelectionChanged(object sender, GridSelectionChangedEventArgs e)
        {            
            // Raise "Row unselected" event when any row was removed from UI selection.
            if (e.RemovedItems != null)
            {
                // Removed items are reported before added ones, so a selection change yields
                // "RowUnselected" for the old row before "RowSelected" for the new one.
                foreach (var dataRow in e.RemovedItems.OfType<GridRowInfo>())
                {
                    // Raise "Row unselected" event.
                    int rowIndex = DataRows.IndexOf(dataRow.RowData as DataRow);
                    // Rows that are no longer in DataRows, for example ones just deleted, give
                    // index -1 and raise no event.
                    if (IsRowIndexValid(rowIndex))
                    {
						RaiseControlEvent("RowUnselected", rowIndex);
					}
				}
            }

            // Raise "Row selected" event when any row was selected from UI.
            if (e.AddedItems != null)
            {
                foreach (var dataRow in e.AddedItems.OfType<GridRowInfo>())
                {
                    // Raise "Row selected" event.
                    int rowIndex = DataRows.IndexOf(dataRow.RowData as DataRow);
                    if (IsRowIndexValid(rowIndex))
                    {
						RaiseControlEvent("RowSelected", rowIndex);
					}
				}
            }
        }


        /// <summary>
        /// Raise "Row added" or "Row deleted" event when any row was added or deleted from the collection.
        /// </summary>        
        /// <remarks>
        /// Worked also for operations with a ViewModel, that notifies the UI about changes in its collection.
        /// </remarks>
        private void Evt_DataRows_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Raise "row added" event if any was added to the collection from UI.
            if (e.Action == NotifyCollectionChangedAction.Add)
            {
                // Get added rows from event args.
                if (e.NewItems != null)
                {
                    foreach (var dataRow in e.NewItems.OfType<DataRow>())
                    {
						// Every item in one notification reports the same starting index; with the
						// single Insert used here there is exactly one item.
						RaiseControlEvent("RowAdded", e.NewStartingIndex);
					}
				}
            }

            // Raise "row deleted" event if any was removed from the collection from UI.
            if (e.Action == NotifyCollectionChangedAction.Remove)
            {
                // Get removed rows from event args.
                if (e.OldItems != null)
                {
                    foreach (var dataRow in e.OldItems.OfType<DataRow>())
                    {
						RaiseControlEvent("RowDeleted", e.OldStartingIndex);
					}
				}
            }


            // Raise "rows cleared" event if collection was cleared from UI.
            if (e.Action == NotifyCollectionChangedAction.Reset && DataRows.Count == 0)
            {			
                // A Reset with rows still present raises nothing, so only a Reset that leaves the
                // collection empty counts as a clear.
                RaiseControlEvent("RowsCleared", eventData: null);
			}
        }


        /// <summary>
        /// Raise "Cell lost focus" and "Cell got focus" events when current cell is changed.
        /// </summary>
        private void Evt_DataGrid_CurrentCellActivated(object sender, CurrentCellActivatedEventArgs e)
        {
            // Raise "cell lost focus" event.
            if (!e.PreviousRowColumnIndex.IsEmpty)
            {
				// The grid reports its own row index, which includes header rows, so it is
				// converted to a record index before validation.
				int rowIndex = GridIndexResolver.ResolveToRecordIndex(DataGrid, e.PreviousRowColumnIndex.RowIndex);
				int colIndex = e.PreviousRowColumnIndex.ColumnIndex;
				if (IsRowIndexValid(rowIndex) && IsColIndexValid(colIndex))
                {
                    CellCoord cell = new CellCoord(rowIndex, colIndex);
					RaiseControlEvent("CellLostFocus", cell);
				}
			}

            // Raise "cell got focus" event.
            if (!e.CurrentRowColumnIndex.IsEmpty)
            {
				// The same conversion applies here, so the "CellGotFocus" coordinates match
				// GetCellValue indices.
				int rowIndex = GridIndexResolver.ResolveToRecordIndex(DataGrid, e.CurrentRowColumnIndex.RowIndex);                
                int colIndex = e.CurrentRowColumnIndex.ColumnIndex;
				if (IsRowIndexValid(rowIndex) && IsColIndexValid(colIndex))
				{
                    CellCoord cell = new CellCoord(rowIndex, colIndex);
					RaiseControlEvent("CellGotFocus", cell);
				}
			}
        }


        /// <summary>
        /// Raise "Cell data changed" event when any DataRow->Column property is changed.
        /// </summary>        
        /// <remarks>
        /// Workable only when DataRow->Column properties are actual (non-virtual) members, that implement INotifyPropertyChanged.
        /// That pattern will be used to update properties, connected wt ViewModels, 
        /// because ViewModel is changing its own DataRow->Column properties, not setting values to table cells by indices.
        /// To bind collection of DataRow to ViewModel, raising PropertyChanged event, will be needed anyway.
        /// </remarks>
        private void Evt_DataRow_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Get DataRow from the sender object.
            DataRow dataRow = sender as DataRow;
            if (dataRow != null)
            {
                int rowIndex = DataRows.IndexOf(dataRow);
                int colIndex = -1;
                // Only property names shaped "ColN" map to a column, e.g. "Col12" gives column 12;
                // any other name keeps colIndex at -1 and raises no event.
                if (!string.IsNullOrEmpty(e.PropertyName) && e.PropertyName.StartsWith("Col"))
                    int.TryParse(e.PropertyName.Substring("Col".Length), out colIndex);



                // A row whose handler fires after it has left DataRows gives index -1 and raises
                // nothing; columns beyond the grid's column count are also dropped.
                if (IsRowIndexValid(rowIndex) && IsColIndexValid(colIndex))
                {
                    CellCoord cell = new CellCoord(rowIndex, colIndex);
                    RaiseControlEvent("CellDataChanged", cell);
                }
            }
        }

        /// <summary>
        /// Grid Data Row class.
        /// </summary>        
        /// <remarks>
        /// That class should be bindable to ViewModels, that will be converted to Forms.
        /// </remarks>
        private class DataRow : INotifyPropertyChanged
        {
            public event PropertyChangedEventHandler PropertyChanged;

			private bool SetProperty<T>(ref T field, T newValue, [CallerMemberName] string propertyName = null)
			{
				// Setting an equal value raises no PropertyChanged, so rewriting a cell with the
				// same value raises no "CellDataChanged".
				if (!Equals(field, newValue))
				{
					field = newValue;
					PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
					return true;
				}
				return false;
			}


			public object Col0 { get => _Col0; set => SetProperty(ref _Col0, value); }
            public object Col1 { get => _Col1; set => SetProperty(ref _Col1, value); }
            public object Col2 { get => _Col2; set => SetProperty(ref _Col2, value); }
            public object Col3 { get => _Col3; set => SetProperty(ref _Col3, value); }
            public object Col4 { get => _Col4; set => SetProperty(ref _Col4, value); }
            public object Col5 { get => _Col5; set => SetProperty(ref _Col5, value); }
            public object Col6 { get => _Col6; set => SetProperty(ref _Col6, value); }
            public object Col7 { get => _Col7; set => SetProperty(ref _Col7, value); }
            public object Col8 { get => _Col8; set => SetProperty(ref _Col8, value); }
            public object Col9 { get => _Col9; set => SetProperty(ref _Col9, value); }
            public object Col10 { get => _Col10; set => SetProperty(ref _Col10, value); }
            public object Col11 { get => _Col11; set => SetProperty(ref _Col11, value); }
            public object Col12 { get => _Col12; set => SetProperty(ref _Col12, value); }
            public object Col13 { get => _Col13; set => SetProperty(ref _Col13, value); }
            public object Col14 { get => _Col14; set => SetProperty(ref _Col14, value); }
            public object Col15 { get => _Col15; set => SetProperty(ref _Col15, value); }
            public object Col16 { get => _Col16; set => SetProperty(ref _Col16, value); }
            public object Col17 { get => _Col17; set => SetProperty(ref _Col17, value); }
            public object Col18 { get => _Col18; set => SetProperty(ref _Col18, value); }
            public object Col19 { get => _Col19; set => SetProperty(ref _Col19, value); }
            public object Col20 { get => _Col20; set => SetProperty(ref _Col20, value); }
            public object Col21 { get => _Col21; set => SetProperty(ref _Col21, value); }
            public object Col22 { get => _Col22; set => SetProperty(ref _Col22, value); }
            public object Col23 { get => _Col23; set => SetProperty(ref _Col23, value); }
            public object Col24 { get => _Col24; set => SetProperty(ref _Col24, value); }
            public object Col25 { get => _Col25; set => SetProperty(ref _Col25, value); }
            public object Col26 { get => _Col26; set => SetProperty(ref _Col26, value); }
            public object Col27 { get => _Col27; set => SetProperty(ref _Col27, value); }
            public object Col28 { get => _Col28; set => SetProperty(ref _Col28, value); }
            public object Col29 { get => _Col29; set => SetProperty(ref _Col29, value); }
            public object Col30 { get => _Col30; set => SetProperty(ref _Col30, value); }
            public object Col31 { get => _Col31; set => SetProperty(ref _Col31, value); }
            public object Col32 { get => _Col32; set => SetProperty(ref _Col32, value); }
            public object Col33 { get => _Col33; set => SetProperty(ref _Col33, value); }
            public object Col34 { get => _Col34; set => SetProperty(ref _Col34, value); }
            public object Col35 { get => _Col35; set => SetProperty(ref _Col35, value); }
            public object Col36 { get => _Col36; set => SetProperty(ref _Col36, value); }
            public object Col37 { get => _Col37; set => SetProperty(ref _Col37, value); }
            public object Col38 { get => _Col38; set => SetProperty(ref _Col38, value); }
            public object Col39 { get => _Col39; set => SetProperty(ref _Col39, value); }
            public object Col40 { get => _Col40; set => SetProperty(ref _Col40, value); }
            public object Col41 { get => _Col41; set => SetProperty(ref _Col41, value); }
            public object Col42 { get => _Col42; set => SetProperty(ref _Col42, value); }
            public object Col43 { get => _Col43; set => SetProperty(ref _Col43, value); }
            public object Col44 { get => _Col44; set => SetProperty(ref _Col44, value); }
            public object Col45 { get => _Col45; set => SetProperty(ref _Col45, value); }
            public object Col46 { get => _Col46; set => SetProperty(ref _Col46, value); }
            public object Col47 { get => _Col47; set => SetProperty(ref _Col47, value); }
            public object Col48 { get => _Col48; set => SetProperty(ref _Col48, value); }
            public object Col49 { get => _Col49; set => SetProperty(ref _Col49, value); }

            private object _Col0;
            private object _Col1;
            private object _Col2;
            private object _Col3;
            private object _Col4;
            private object _Col5;
            private object _Col6;
            private object _Col7;
            private object _Col8;
            private object _Col9;
            private object _Col10;
            private object _Col11;
            private object _Col12;
            private object _Col13;
            private object _Col14;
            private object _Col15;
            private object _Col16;
            private object _Col17;
            private object _Col18;
            private object _Col19;
            private object _Col20;
            private object _Col21;
            private object _Col22;
            private object _Col23;
            private object _Col24;
            private object _Col25;
            private object _Col26;
            private object _Col27;
            private object _Col28;
            private object _Col29;
            private object _Col30;
            private object _Col31;
            private object _Col32;
            private object _Col33;
            private object _Col34;
            private object _Col35;
            private object _Col36;
            private object _Col37;
            private object _Col38;
            private object _Col39;
            private object _Col40;
            private object _Col41;
            private object _Col42;
            private object _Col43;
            private object _Col44;
            private object _Col45;
            private object _Col46;
            private object _Col47;
            private object _Col48;
            private object _Col49;

            /// <summary>
            /// Must equal the number of ColN properties above; IsColIndexValid caps indices with it
            /// so the reflection lookup never asks for a missing property.
            /// </summary>
            public const int MaxColCount = 50;

            /// <summary>
            /// Gets a DataRow column value by its zero-based index.
            /// </summary>
            /// <param name="colIndex">Zero-based index of the column.</param>
            /// <returns>Column value.</returns>
            public object this[int colIndex]
            {
                get
                {
                    // Reflection by name ties this indexer to the "ColN" property naming; a
                    // property name that does not exist makes GetProperty return null and the call
                    // throw.
                    return typeof(DataRow).GetProperty($"Col{colIndex}").GetValue(this);
                }
                set
                {
                    typeof(DataRow).GetProperty($"Col{colIndex}").SetValue(this, value);
                }
            }
        }


        /// <summary>
        /// Add a row to the Form.
        /// </summary>
        public void AddRow()
        {
            // Insert a row to the data grid at the end index.
            InsertRow(DataRows.Count);
        }


        /// <summary>
        /// Insert a row to the Form at specified position.
        /// </summary>
        /// <param name="rowIndex">Zero-based index to insert the new row at.</param>
        public void InsertRow(int rowIndex)
        {
            // Validate specified index.
            if (rowIndex < 0 || rowIndex > DataRows.Count)
                return;

            // Create a new data row.
            DataRow dataRow = new DataRow();
            // Subscribing before insertion means every row in DataRows has exactly one handler;
            // DeleteRow and ClearRows remove it so removed rows raise no more events.
            dataRow.PropertyChanged += Evt_DataRow_PropertyChanged;

            // Add the data row to the collection at specified index.
            // The observer at Evt_DataRows_CollectionChanged will create a new grid row at the collection.
            DataRows.Insert(rowIndex, dataRow);
        }


        /// <summary>
        /// Delete a row from the Form at specified position.
        /// </summary>
        /// <param name="rowIndex">Zero-based index of the row to delete.</param>
        public void DeleteRow(int rowIndex)
        {
            // Validate specified index.
            if (!IsRowIndexValid(rowIndex))
                return;

            // Detach changes observer from the data row.
            var dataRow = DataRows[rowIndex];
            if (dataRow != null)
                dataRow.PropertyChanged -= Evt_DataRow_PropertyChanged;


            // Remove the data row from the colletion at specified index.
            // The observer at Evt_DataRows_CollectionChanged will remove the grid row from the collection.
            DataRows.RemoveAt(rowIndex);
        }

        /// <summary>
        /// Clear all rows in the Form.
        /// </summary>
        public void ClearRows()
        {
            // Clean PropertyChanged subscription in data rows.
            DataRows.Where(dataRow => dataRow != null).ToList()
                .ForEach(dataRow => dataRow.PropertyChanged -= Evt_DataRow_PropertyChanged);

            // Clear rows.
            DataRows.Clear();              
        }



        /// <summary>
        /// Get value of a cell at specified zero-based indices of row and column.
        /// </summary>
        /// <param name="rowIndex">Zero-based index of the row.</param>
        /// <param name="colIndex">Zero-based index of the column.</param>
        /// <returns>Cell value.</returns>
        public object GetCellValue(int rowIndex, int colIndex)
        {
            // Validate specified index.
            if (!(IsRowIndexValid(rowIndex) && IsColIndexValid(colIndex)))
                return null;

            return DataRows[rowIndex][colIndex];
        }

        /// <summary>
        /// Set value to a cell at specified zero-based indices of row and column.
        /// </summary>
        /// <param name="rowIndex">Zero-based index of the row.</param>
        /// <param name="colIndex">Zero-based index of the column.</param>
        /// <param name="value">New cell value.</param>
        public void SetCellValue(int rowIndex, int colIndex, object value)
        {
            // Validate specified index.
            if (!(IsRowIndexValid(rowIndex) && IsColIndexValid(colIndex)))
                return;

            DataRows[rowIndex][colIndex] = value;
        }

        private bool IsRowIndexValid(int rowIndex) => rowIndex >= 0 && rowIndex < DataRows.Count;
        /// <summary>
        /// Both limits apply: a grid with 60 columns can still only address columns 0 to 49.
        /// </summary>
        private bool IsColIndexValid(int colIndex) => colIndex >= 0 && colIndex < DataGrid.Columns.Count && colIndex < DataRow.MaxColCount;
    }
}
