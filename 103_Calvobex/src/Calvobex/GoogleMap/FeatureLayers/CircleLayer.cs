using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Collections;
using System.Collections.ObjectModel;
using System.Linq;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;

namespace Calvobex.GoogleMap.FeatureLayers
{
   /// <summary>
   /// Class providing the functionality of a feature layer containing circle features.
   /// </summary>
   /// <remarks><para>To add features to a CircleLayer, use its Collection property
   /// to obtain a CircleCollection object that provides access to
   /// the features in the layer. For more information, see the CircleCollection topic.</para>
   /// <para>You can also control how circles are drawn. In addition to displaying circles differently when
   /// they are selected, highlighted, or regular, you can create two different appearances and draw certain
   /// circles according to their titles and other user-defined properties. For more information, see CircleLayer.DisplaySettings.</para></remarks>
   public sealed class CircleLayer : FeatureLayer
   {
      bool m_inspectable;
      bool m_clickable;
      bool m_doubleClickable;
      bool m_visible;
      int m_zIndex;
      bool m_draggable;
      bool m_editable;
      [DebuggerBrowsable(DebuggerBrowsableState.Never)]
      CircleCollection m_collection;

      /// <summary>
      /// Gets or sets a Boolean value indicating whether features in a CircleLayer will respond to mouse events by changing appearance.
      /// </summary>
      public bool Inspectable
      {
         get => m_inspectable;
         set
         {
            // Each switch setter stores the layer value first and then pushes it to every circle
            // already held. Circles added later are not touched by this loop. An empty collection
            // only updates the stored value.
            m_inspectable = value;
            for (int i = 0; i < Collection.Count; i++)
            {
               Collection.SetInspectable(i, value);
            }
         }
      }
      /// <summary>
      /// Gets or sets a Boolean value indicating whether features in a CircleLayer will respond to mouse events.
      /// </summary>
      public bool Clickable
      {
         get => m_clickable;
         set
         {
            m_clickable = value;
            for (int i = 0; i < Collection.Count; i++)
            {
               Collection.SetClickable(i, value);
            }
         }
      }
      /// <summary>
      /// Sets a Boolean value indicating whether features in a CircleLayer will respond to double-click events.
      /// </summary>
      public bool DoubleClickable
      {
         set
         {
            // There is no getter, so the stored value is never read back through this property.
            m_doubleClickable = value;
            for (int i = 0; i < Collection.Count; i++)
            {
               Collection.SetDoubleClickable(i, value);
            }
         }
      }
      /// <summary>
      /// Gets or sets a Boolean value indicating whether features in a CircleLayer will be displayed or not.
      /// </summary>
      /// <remarks>If a CircleLayer is not visible, no CircleItem will be displayed. This value does not override individual CircleItem.Visible values.
      /// Individual items will be shown if their Visible value is true and their CircleLayer containers Visible value is <c>true</c>.</remarks>
      public override bool Visible
      {
         get => m_visible;
         set
         {
            // Setting this overwrites the Visible value of every circle currently in the layer,
            // including circles that were hidden one by one.
            m_visible = value;
            for (int i = 0; i < Collection.Count; i++)
            {
               Collection.SetVisible(i, value);
            }
         }
      }
      /// <summary>
      /// Sets the persistent value of CircleItem.ZIndex for all circles in the layer.
      /// </summary>
      public int ZIndex
      {
         set
         {
            if (value < 0)
               return;

            m_zIndex = value;
            for (int i = 0; i < Collection.Count; i++)
            {
               Collection.SetZIndex(i, value);
            }
         }
      }
      /// <summary>
      /// Sets whether features in the layer can be dragged by clicking the left mouse button.
      /// </summary>
      public bool Draggable
      {
         set
         {
            m_draggable = value;
            for (int i = 0; i < Collection.Count; i++)
            {
               Collection.SetDraggable(i, value);
            }
         }
      }
      /// <summary>
      /// Sets whether features in the layer can be editable by clicking the left mouse button.
      /// </summary>
      public bool Editable
      {
         set
         {
            m_editable = value;
            for (int i = 0; i < Collection.Count; i++)
            {
               Collection.SetEditable(i, value);
            }
         }
      }
      /// <summary>
      /// Sets the normal display settings for circles.
      /// </summary>
      /// <remarks>Use the CircleDisplaySettings class to specify how circles in this layer will
      /// be drawn when they are not selected or highlighted.</remarks>
      public CircleDisplaySettings DisplaySettings
      {
         set
         {
            // A null value is ignored, so the current normal settings stay in place.
            if (value == null)
               return;

            // The layer's own normal settings are stored before the loop, so each circle sees the
            // new values when it is updated. Each circle receives null rather than the settings
            // object.
            CopyDisplaySettings(DisplayModeOption.Normal, value);
            for (int i = 0; i < Collection.Count; i++)
            {
               Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
            }
         }
      }
      /// <summary>
      /// Sets the selected and highlighted display settings for circles.
      /// </summary>
      /// <remarks>
      /// This property only sets display settings for circles that are in a selected or highlighted state. 
      /// Circles are highlighted either when the mouse is hovering over them or when they're found in 
      /// Calvobex.GoogleMap.MapControlBase.SearchResults. <para>Use the CircleDisplaySettings class to specify 
      /// how the circle appears when selected or highlighted. Note that highlight settings do not have to be specified
      /// for every property.  Properties that are not specified in a circle's highlight settings will be carried over
      /// from the circle's normal display settings.</para></remarks>
      public CircleDisplaySettings HighlightDisplaySettings
      {
         set
         {
            if (value == null)
               return;

            // Highlighted settings are stored on the layer before any circle is updated, so the
            // per-circle calls see the new values. A null value is ignored and the current
            // highlight settings stay in place.
            CopyDisplaySettings(DisplayModeOption.Highlighted, value);
            for (int i = 0; i < Collection.Count; i++)
            {
               Collection.SetDisplaySettings(i, DisplayModeOption.Highlighted, null);
            }
         }
      }
      /// <summary>
      /// Gets the CircleCollection that represents the features of this CircleLayer.
      /// </summary>
      public CircleCollection Collection
      {
         get => m_collection;
         private set => m_collection = value;
      }

      internal CircleLayer(MapServiceBase map, string name, object tag = null) : base(map, FeatureLayerTypeOption.Circle, name, tag)
      {
         // These defaults make new layers visible and responsive to mouse input, but not draggable
         // or editable. They are only stored here; no circle exists yet to receive them.
         m_inspectable = true;
         m_clickable = true;
         m_doubleClickable = true;
         m_visible = true;
         m_zIndex = 0;
         m_draggable = false;
         m_editable = false;
         // The collection must exist before any property setter runs, because every setter loops
         // over Collection.Count and would throw on a null collection.
         Collection = new CircleCollection(this);
         // Normal display settings start from a default CircleDisplaySettings, so the layer has
         // both modes defined before any circle is added.
         SetDisplaySettings(DisplayModeOption.Normal, new CircleDisplaySettings());
         // Highlighted circles default to green outlines with a light green fill. Properties left
         // unset here are carried over from the normal settings.
         SetDisplaySettings(DisplayModeOption.Highlighted, new CircleDisplaySettings
         {
            StrokeColor = CalvobexColor.Green,
            FillColor = CalvobexColor.LightGreen
         });
      }
   }
}
