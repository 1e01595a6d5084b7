namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// Represents an item that may or may not be selected. 
	/// </summary>
	/// <typeparam name="T">The type to serialize. Should a value type.</typeparam>
	public class SelectableItem<T>
	{
		/// <summary>
		/// Gets the selectable value. The type should be value type (struct).
		/// </summary>
		public T Value { get; private set; }

		/// <summary>
		/// Gets if the item is currently selected.
		/// </summary>
		public bool IsSelected { get; private set; }

		/// <summary>
		/// Only created inside the library, so callers cannot change the value or the selection
		/// state.
		/// </summary>
		internal SelectableItem(T value, bool isSelected)
		{
			Value = value;
			IsSelected = isSelected;
		}
	}
}
