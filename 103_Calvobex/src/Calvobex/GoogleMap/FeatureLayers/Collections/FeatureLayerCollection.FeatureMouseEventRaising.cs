/*
 * Routes a mouse event on a map feature to one of 32 handler members, chosen by the feature layer
 * type option and by which of the two methods is called. Both methods turn the screen position
 * into a whole-pixel Point and the coordinates into a LatLng. They map the option to a slot from 0
 * to 15 by subtracting ValueProvider.hyq(13), then invoke that slot's handler with a
 * FeatureMouseEventArgs. The first method uses the odd-numbered handlers and the second the
 * even-numbered ones, so one slot pairs handlers such as 01 and 02.
 */
using Calvobex.GoogleMap;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.FeatureLayers.Collections;
using System;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
	public sealed partial class FeatureLayerCollection
	{
		/// <summary>
		/// Raises the odd-numbered handler for the option's slot, or nothing when the slot is out
		/// of range or nobody subscribed.
		/// </summary>
		internal void RaiseFeatureMouseEventFirstGroup(global::Calvobex.GoogleMap.FeatureLayers.FeatureLayerTypeOption option, string featureLayerId, int featureIndex, double screenX, double screenY, double latitude, double longitude)
		{
			// Casting to int truncates toward zero, so 12.9 becomes 12 and -3.7 becomes -3.
			global::System.Drawing.Point pixel = new global::System.Drawing.Point((int)screenX, (int)screenY);
			global::Calvobex.GoogleMap.GeoData.LatLng location = new global::Calvobex.GoogleMap.GeoData.LatLng(latitude, longitude);
			global::System.EventHandler<global::Calvobex.GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> eventHandler;
			// The slot is the option's integer value minus the offset; an option equal to the
			// offset plus 2 selects FeatureMouseHandler05 here and FeatureMouseHandler06 in the
			// second method.
			switch ((int)option - ValueProvider.hyq(13))
			{
			case 0:
				eventHandler = this.FeatureMouseHandler01;
				break;
			case 1:
				eventHandler = this.FeatureMouseHandler03;
				break;
			case 2:
				eventHandler = this.FeatureMouseHandler05;
				break;
			case 3:
				eventHandler = this.FeatureMouseHandler07;
				break;
			case 4:
				eventHandler = this.FeatureMouseHandler09;
				break;
			case 5:
				eventHandler = this.FeatureMouseHandler11;
				break;
			case 6:
				eventHandler = this.FeatureMouseHandler13;
				break;
			case 7:
				eventHandler = this.FeatureMouseHandler15;
				break;
			case 8:
				eventHandler = this.FeatureMouseHandler17;
				break;
			case 9:
				eventHandler = this.FeatureMouseHandler19;
				break;
			case 10:
				eventHandler = this.FeatureMouseHandler21;
				break;
			case 11:
				eventHandler = this.FeatureMouseHandler23;
				break;
			case 12:
				eventHandler = this.FeatureMouseHandler25;
				break;
			case 13:
				eventHandler = this.FeatureMouseHandler27;
				break;
			case 14:
				eventHandler = this.FeatureMouseHandler29;
				break;
			case 15:
				eventHandler = this.FeatureMouseHandler31;
				break;
			// Options whose slot falls outside 0 to 15 raise no event and report no error.
			default:
				return;
			}
			// The handler is read into a local first, so a null check and call act on the same
			// snapshot of subscribers.
			if (eventHandler != null)
			{
				eventHandler(this, new global::Calvobex.GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs(featureLayerId, featureIndex, pixel, location));
			}
		}

		/// <summary>
		/// Same steps as the first method, but each slot selects the even-numbered handler.
		/// </summary>
		internal void RaiseFeatureMouseEventSecondGroup(global::Calvobex.GoogleMap.FeatureLayers.FeatureLayerTypeOption option, string featureLayerId, int featureIndex, double screenX, double screenY, double latitude, double longitude)
		{
			global::System.Drawing.Point pixel = new global::System.Drawing.Point((int)screenX, (int)screenY);
			global::Calvobex.GoogleMap.GeoData.LatLng location = new global::Calvobex.GoogleMap.GeoData.LatLng(latitude, longitude);
			global::System.EventHandler<global::Calvobex.GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> eventHandler;
			switch ((int)option - ValueProvider.hyq(13))
			{
			case 0:
				eventHandler = this.FeatureMouseHandler02;
				break;
			case 1:
				eventHandler = this.FeatureMouseHandler04;
				break;
			case 2:
				eventHandler = this.FeatureMouseHandler06;
				break;
			case 3:
				eventHandler = this.FeatureMouseHandler08;
				break;
			case 4:
				eventHandler = this.FeatureMouseHandler10;
				break;
			case 5:
				eventHandler = this.FeatureMouseHandler12;
				break;
			case 6:
				eventHandler = this.FeatureMouseHandler14;
				break;
			case 7:
				eventHandler = this.FeatureMouseHandler16;
				break;
			case 8:
				eventHandler = this.FeatureMouseHandler18;
				break;
			case 9:
				eventHandler = this.FeatureMouseHandler20;
				break;
			case 10:
				eventHandler = this.FeatureMouseHandler22;
				break;
			case 11:
				eventHandler = this.FeatureMouseHandler24;
				break;
			case 12:
				eventHandler = this.FeatureMouseHandler26;
				break;
			case 13:
				eventHandler = this.FeatureMouseHandler28;
				break;
			case 14:
				eventHandler = this.FeatureMouseHandler30;
				break;
			case 15:
				eventHandler = this.FeatureMouseHandler32;
				break;
			// As in the first method, an unmatched option is silently ignored.
			default:
				return;
			}
			// No subscribers means no event arguments are created or delivered.
			if (eventHandler != null)
			{
				eventHandler(this, new global::Calvobex.GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs(featureLayerId, featureIndex, pixel, location));
			}
		}
	}
}
