/*
 * Holds the bubble pins of one BubblePinLayer in a list and exposes indexed edits on them. Each
 * public mutator first calls EnsureInitialized on the layer's source. It then either writes the
 * pin's fields directly and calls NotifyPinDisplayChanged, or passes the collection to a
 * PinCollectionExtensions helper. The indexer and Count read the list without that initialization
 * call.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;
using System.Collections.Generic;
using System.Diagnostics;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
	public sealed class BubblePinCollection : FeatureCollectionBase
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private BubblePinLayer bubblePinLayerValue;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private List<BubblePin> bubblePinsValue;

		internal BubblePinLayer Layer
		{
			get
			{
				return bubblePinLayerValue;
			}
			private set
			{
				bubblePinLayerValue = value;
			}
		}

		internal List<BubblePin> Pins
		{
			get
			{
				return bubblePinsValue;
			}
			private set
			{
				bubblePinsValue = value;
			}
		}

		public BubblePin this[int i]
		{
			get
			{
				return Pins[i];
			}
		}

		public int Count
		{
			get
			{
				return Pins.Count;
			}
		}

		/// <summary>
		/// Layer is set once here, and the private setters mean only this class can replace the
		/// layer or the pin list. The list starts empty.
		/// </summary>
		internal BubblePinCollection(BubblePinLayer layer)
		{
			Layer = layer;
			Pins = new List<BubblePin>();
		}

		public void Add(BubblePin pin)
		{
			Layer.Source.EnsureInitialized();
			PinCollectionExtensions.AddPin(this, pin);
		}

		public void SetDescription(int index, string description)
		{
			Layer.Source.EnsureInitialized();
			// Null and empty descriptions are both stored as "", so the pin never holds null here.
			// An out-of-range index throws from the list before any notification is sent.
			Pins[index].Description = string.IsNullOrEmpty(description) ? "" : description;
			PinCollectionExtensions.NotifyPinDisplayChanged(this, index);
		}

		public void SetText(int index, string text)
		{
			Layer.Source.EnsureInitialized();
			Pins[index].Text = string.IsNullOrEmpty(text) ? "" : text;
			PinCollectionExtensions.NotifyPinDisplayChanged(this, index);
		}

		public void SetOptions(int index, string description, string text, BubblePinDisplaySettings displaySettings, BubblePinDisplaySettings highlightDisplaySettings)
		{
			Layer.Source.EnsureInitialized();
			BubblePin bubblePin = Pins[index];
			// All four values are written before the single notification at the end, so one call
			// reports the combined change.
			bubblePin.Description = (string.IsNullOrEmpty(description) ? "" : description);
			Pins[index].Text = (string.IsNullOrEmpty(text) ? "" : text);
			Pins[index].SetDisplaySettings(DisplayModeOption.Normal, displaySettings);
			Pins[index].SetDisplaySettings(DisplayModeOption.Highlight, highlightDisplaySettings);
			PinCollectionExtensions.NotifyPinDisplayChanged(this, index);
		}

		public void SetLocation(int index, double lat, double lng)
		{
			Layer.Source.EnsureInitialized();
			PinCollectionExtensions.SetPosition(this, index, lat, lng);
		}

		public void RemoveAll()
		{
			Layer.Source.EnsureInitialized();
			PinCollectionExtensions.ClearPins(this);
		}

		public void SetInspectable(int index, bool inspectable)
		{
			Layer.Source.EnsureInitialized();
			PinCollectionExtensions.SetInspectable(this, index, inspectable);
		}

		public void SetZIndex(int index, int zIndex)
		{
			Layer.Source.EnsureInitialized();
			// Negative values are silently ignored. For example, SetZIndex(0, -1) leaves pin 0
			// unchanged, while SetZIndex(0, 0) is applied.
			if (zIndex >= 0)
			{
				PinCollectionExtensions.SetZIndex(this, index, zIndex);
			}
		}

		public void SetDraggable(int index, bool draggable)
		{
			Layer.Source.EnsureInitialized();
			PinCollectionExtensions.SetDraggable(this, index, draggable);
		}
	}
}
