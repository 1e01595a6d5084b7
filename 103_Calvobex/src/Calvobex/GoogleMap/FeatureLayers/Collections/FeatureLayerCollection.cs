/*
 * Holds the per-instance state of a sealed feature layer collection: a MapServiceBase owner, a
 * string-keyed dictionary of FeatureLayer objects, and 184 private EventHandler fields, each
 * holding a delegate chain typed by one of the feature event argument classes. The handler fields
 * follow a fixed pattern: four blocks of eight, then eight pairs made of a seven-field block and a
 * twelve-field block. That gives 4 × 8 + 8 × (7 + 12) = 184. Every field is an instance field, so
 * each collection keeps its own subscribers and layers, and all of them start out null.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    /// <summary>
    /// Represents the feature layer collection.
    /// </summary>
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// The first four blocks share one eight-field layout, in this order: three
        /// FeatureMouseEventArgs slots, one FeatureMouseClickEventArgs slot, one
        /// FeatureMouseDoubleClickEventArgs slot and three FeatureDragEventArgs slots. A null slot
        /// means no handler is attached, so raising it needs a null check or ?.Invoke, since
        /// calling a null delegate throws NullReferenceException.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> featureMouseEvent1;
        private EventHandler<FeatureMouseEventArgs> featureMouseEvent2;
        private EventHandler<FeatureMouseEventArgs> featureMouseEvent3;
        private EventHandler<FeatureMouseClickEventArgs> clickHandler;
        private EventHandler<FeatureMouseDoubleClickEventArgs> doubleClickHandler;
        /// <summary>
        /// The three drag slots share FeatureDragEventArgs, so only the field a handler is stored
        /// in tells them apart. Storing a handler in the wrong one of these fields still compiles.
        /// </summary>
        private EventHandler<FeatureDragEventArgs> featureDragEvent6;
        private EventHandler<FeatureDragEventArgs> featureDragEvent7;
        private EventHandler<FeatureDragEventArgs> dragHandler;

        /// <summary>
        /// Second eight-field block, same type order as the first. Delegates are immutable: +=
        /// stores a new combined delegate in the field and -= stores a new one without that
        /// handler. For example, adding A then B gives a list invoked A then B; removing A leaves
        /// B; removing B sets the field back to null.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> featureMouseEvent9;
        private EventHandler<FeatureMouseEventArgs> featureMouseEvent10;
        private EventHandler<FeatureMouseEventArgs> featureMouseEvent11;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent12;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent13;
        private EventHandler<FeatureDragEventArgs> featureDragEvent14;
        private EventHandler<FeatureDragEventArgs> featureDragEvent15;
        private EventHandler<FeatureDragEventArgs> featureDragEvent16;

        /// <summary>
        /// Third eight-field block, identical in types and order to the two above. Its three
        /// FeatureMouseEventArgs slots are likewise told apart only by field, not by type.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> circleMouseMoveHandler;
        private EventHandler<FeatureMouseEventArgs> circleMouseOutHandler;
        private EventHandler<FeatureMouseEventArgs> circleMouseOverHandler;
        private EventHandler<FeatureMouseClickEventArgs> circleMouseClickHandler;
        private EventHandler<FeatureMouseDoubleClickEventArgs> circleMouseDoubleClickHandler;
        private EventHandler<FeatureDragEventArgs> circleDragStartHandler;
        private EventHandler<FeatureDragEventArgs> circleDragHandler;
        private EventHandler<FeatureDragEventArgs> circleDragEndHandler;

        /// <summary>
        /// Fourth and last eight-field block. The types still run mouse, mouse, mouse, click,
        /// double-click, drag, drag, drag.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> featureMouseDown;
        private EventHandler<FeatureMouseEventArgs> featureMouseEvent26;
        private EventHandler<FeatureMouseEventArgs> featureMouseEvent27;
        private EventHandler<FeatureMouseClickEventArgs> featureButtonClick;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent29;
        private EventHandler<FeatureDragEventArgs> dragMoved;
        private EventHandler<FeatureDragEventArgs> dragEnded;
        private EventHandler<FeatureDragEventArgs> dragStarted;

        /// <summary>
        /// First seven-field block: it has two FeatureMouseEventArgs slots instead of three,
        /// followed by click, double-click and three drag slots. From here on each seven-field
        /// block is followed by a twelve-field block, so each pair holds 7 + 12 = 19 fields and
        /// this pair covers fields 33 to 51 in declaration order.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler01;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler02;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent35;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent36;
        private EventHandler<FeatureDragEventArgs> featureDragEvent37;
        private EventHandler<FeatureDragEventArgs> featureDragEvent38;
        private EventHandler<FeatureDragEventArgs> featureDragEvent39;

        /// <summary>
        /// Twelve-field block: five cluster slots come first (two FeatureClusteringEventArgs, one
        /// FeatureClusterMouseClickEventArgs and two FeatureClusterMouseEventArgs), then the
        /// seven-field layout of the block above, so 5 + 7 = 12.
        /// </summary>
        private EventHandler<FeatureClusteringEventArgs> clusterSelected;
        private EventHandler<FeatureClusteringEventArgs> clusteringEndHandler;
        private EventHandler<FeatureClusterMouseClickEventArgs> clusterMouseClickHandler;
        /// <summary>
        /// These two FeatureClusterMouseEventArgs slots share one type, so, as with the drag trios,
        /// which event a handler belongs to is set only by the field that holds it.
        /// </summary>
        private EventHandler<FeatureClusterMouseEventArgs> clusterClick;
        private EventHandler<FeatureClusterMouseEventArgs> clusterClickAlt;
        /// <summary>
        /// Seven-field tail of this block, matching the preceding seven-field block slot for slot.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler03;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler04;
        private EventHandler<FeatureMouseClickEventArgs> clusterableIconMouseClickHandler;
        private EventHandler<FeatureMouseDoubleClickEventArgs> clusterableIconMouseDoubleClickHandler;
        private EventHandler<FeatureDragEventArgs> clusterableIconDragStartHandler;
        private EventHandler<FeatureDragEventArgs> clusterableIconDragHandler;
        private EventHandler<FeatureDragEventArgs> clusterableIconDragEndHandler;

        /// <summary>
        /// Second seven/twelve pair begins, covering fields 52 to 70. The two pairs so far account
        /// for 38 of the 152 fields that follow the eight-field blocks.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler05;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler06;
        private EventHandler<FeatureMouseClickEventArgs> charPinMouseClickHandler;
        private EventHandler<FeatureMouseDoubleClickEventArgs> charPinMouseDoubleClickHandler;
        private EventHandler<FeatureDragEventArgs> charPinDragStartHandler;
        private EventHandler<FeatureDragEventArgs> charPinDragHandler;
        private EventHandler<FeatureDragEventArgs> charPinDragEndHandler;

        /// <summary>
        /// Twelve-field block of the second pair, laid out as five cluster slots followed by the
        /// seven-field tail.
        /// </summary>
        private EventHandler<FeatureClusteringEventArgs> clusterAdded;
        private EventHandler<FeatureClusteringEventArgs> charPinClustering;
        private EventHandler<FeatureClusterMouseClickEventArgs> clusterMouseClickHandler2;
        private EventHandler<FeatureClusterMouseEventArgs> clusterDoubleClick;
        private EventHandler<FeatureClusterMouseEventArgs> clusterDoubleClickAlt;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler07;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler08;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent66;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent67;
        private EventHandler<FeatureDragEventArgs> dragStartHandler;
        private EventHandler<FeatureDragEventArgs> dragHandler2;
        private EventHandler<FeatureDragEventArgs> dragEndHandler;

        /// <summary>
        /// Third pair begins, covering fields 71 to 89 in declaration order.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler09;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler10;
        private EventHandler<FeatureMouseClickEventArgs> dotPinMouseClickHandler;
        private EventHandler<FeatureMouseDoubleClickEventArgs> dotPinMouseDoubleClickHandler;
        private EventHandler<FeatureDragEventArgs> dotPinDragStartHandler;
        private EventHandler<FeatureDragEventArgs> dotPinDragHandler;
        private EventHandler<FeatureDragEventArgs> dotPinDragEndHandler;

        /// <summary>
        /// Twelve-field block of the third pair; its five cluster slots again come before the
        /// mouse, click, double-click and drag slots.
        /// </summary>
        private EventHandler<FeatureClusteringEventArgs> clusterRemoved;
        private EventHandler<FeatureClusteringEventArgs> clusterableDotPinClusteringEndHandler;
        private EventHandler<FeatureClusterMouseClickEventArgs> clusterableDotPinClusterMouseClickHandler;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseDown;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseDownAlt;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler11;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler12;
        private EventHandler<FeatureMouseClickEventArgs> clusterableDotPinMouseClickHandler;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent86;
        private EventHandler<FeatureDragEventArgs> dragStartHandler2;
        private EventHandler<FeatureDragEventArgs> dragHandler3;
        private EventHandler<FeatureDragEventArgs> dragEndHandler2;

        /// <summary>
        /// Fourth pair begins, covering fields 90 to 108 (the 32 fields of the eight-field blocks
        /// plus three earlier pairs of 19 give 89).
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler13;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler14;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent92;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent93;
        private EventHandler<FeatureDragEventArgs> featureDragEvent94;
        private EventHandler<FeatureDragEventArgs> featureDragEvent95;
        private EventHandler<FeatureDragEventArgs> featureDragEvent96;

        /// <summary>
        /// Twelve-field block of the fourth pair, with the same 5 + 7 layout.
        /// </summary>
        private EventHandler<FeatureClusteringEventArgs> clusterCleared;
        private EventHandler<FeatureClusteringEventArgs> clusterableIconPinClusteringEndHandler;
        private EventHandler<FeatureClusterMouseClickEventArgs> clusterableIconPinClusterMouseClickHandler;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseUp;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseOutHandlers;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler15;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler16;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent104;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent105;
        private EventHandler<FeatureDragEventArgs> clusterableIconPinDragStartHandler;
        private EventHandler<FeatureDragEventArgs> clusterableIconPinDragHandler;
        private EventHandler<FeatureDragEventArgs> clusterableIconPinDragEndHandler;

        /// <summary>
        /// Fifth pair begins, covering fields 109 to 127. Like every seven-field block, it has one
        /// FeatureMouseEventArgs slot fewer than the first four blocks.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler17;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler18;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent111;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent112;
        private EventHandler<FeatureDragEventArgs> featureDragEvent113;
        private EventHandler<FeatureDragEventArgs> featureDragEvent114;
        private EventHandler<FeatureDragEventArgs> featureDragEvent115;

        /// <summary>
        /// Twelve-field block of the fifth pair, with the cluster slots first.
        /// </summary>
        private EventHandler<FeatureClusteringEventArgs> clusterRefreshed;
        private EventHandler<FeatureClusteringEventArgs> clusteringEndHandler2;
        private EventHandler<FeatureClusterMouseClickEventArgs> clusterMouseClickHandler3;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseOverHandler;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseOutHandler;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler19;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler20;
        private EventHandler<FeatureMouseClickEventArgs> clusterableTextPinMouseClickHandler;
        private EventHandler<FeatureMouseDoubleClickEventArgs> clusterableTextPinMouseDoubleClickHandler;
        private EventHandler<FeatureDragEventArgs> clusterableTextPinDragStartHandler;
        private EventHandler<FeatureDragEventArgs> clusterableTextPinDragHandlers;
        private EventHandler<FeatureDragEventArgs> clusterableTextPinDragEndHandlers;

        /// <summary>
        /// Sixth pair begins, covering fields 128 to 146.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler21;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler22;
        private EventHandler<FeatureMouseClickEventArgs> bubblePinMouseClickHandlers;
        private EventHandler<FeatureMouseDoubleClickEventArgs> bubblePinMouseDoubleClickHandler;
        private EventHandler<FeatureDragEventArgs> bubblePinDragStartHandler;
        private EventHandler<FeatureDragEventArgs> bubblePinDragHandler;
        private EventHandler<FeatureDragEventArgs> bubblePinDragEndHandler;

        /// <summary>
        /// Twelve-field block of the sixth pair, with the same 5 + 7 layout.
        /// </summary>
        private EventHandler<FeatureClusteringEventArgs> clusterExpanded;
        private EventHandler<FeatureClusteringEventArgs> bubblePinClustering;
        private EventHandler<FeatureClusterMouseClickEventArgs> clusterMouseClickHandler4;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseEnter;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseEnterAlt;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler23;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler24;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent142;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent143;
        private EventHandler<FeatureDragEventArgs> dragStartHandler3;
        private EventHandler<FeatureDragEventArgs> dragHandler4;
        private EventHandler<FeatureDragEventArgs> clusterableBubblePinDragEndHandler;

        /// <summary>
        /// Seventh pair begins, covering fields 147 to 165.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler25;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler26;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent149;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent150;
        private EventHandler<FeatureDragEventArgs> featureDragEvent151;
        private EventHandler<FeatureDragEventArgs> featureDragEvent152;
        private EventHandler<FeatureDragEventArgs> featureDragEvent153;

        /// <summary>
        /// Twelve-field block of the seventh pair, with the cluster slots first.
        /// </summary>
        private EventHandler<FeatureClusteringEventArgs> clusterCollapsed;
        private EventHandler<FeatureClusteringEventArgs> clusterableFoamPinClusteringEndHandler;
        private EventHandler<FeatureClusterMouseClickEventArgs> clusterClickHandler;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseLeave;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseLeaveAlt;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler27;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler28;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent161;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent162;
        private EventHandler<FeatureDragEventArgs> dragStartHandler4;
        private EventHandler<FeatureDragEventArgs> dragHandler5;
        private EventHandler<FeatureDragEventArgs> dragEndHandler3;

        /// <summary>
        /// Eighth and last pair begins, covering fields 166 to 184.
        /// </summary>
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler29;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler30;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent168;
        private EventHandler<FeatureMouseDoubleClickEventArgs> featureMouseDoubleClickEvent169;
        private EventHandler<FeatureDragEventArgs> dragStartHandler5;
        private EventHandler<FeatureDragEventArgs> ballPinDragHandler;
        private EventHandler<FeatureDragEventArgs> ballPinDragEndHandler;

        /// <summary>
        /// Last twelve-field block; its final drag slot is the 184th and last handler field.
        /// </summary>
        private EventHandler<FeatureClusteringEventArgs> clusterHovered;
        private EventHandler<FeatureClusteringEventArgs> ballPinClustering;
        private EventHandler<FeatureClusterMouseClickEventArgs> clusterableBallPinClusterMouseClickHandler;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseMove;
        private EventHandler<FeatureClusterMouseEventArgs> clusterMouseMoveAlt;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler31;
        private EventHandler<FeatureMouseEventArgs> FeatureMouseHandler32;
        private EventHandler<FeatureMouseClickEventArgs> featureMouseClickEvent180;
        private EventHandler<FeatureMouseDoubleClickEventArgs> clusterableBallPinMouseDoubleClickHandler;
        private EventHandler<FeatureDragEventArgs> clusterableBallPinDragStartHandler;
        private EventHandler<FeatureDragEventArgs> clusterableBallPinDragHandler;
        private EventHandler<FeatureDragEventArgs> clusterableBallPinDragEndHandler;

        /// <summary>
        /// MapServiceBase reference for this collection. It is not readonly, so it can be replaced
        /// after construction, and it stays null until assigned.
        /// </summary>
        private MapServiceBase owner;

        /// <summary>
        /// Layers keyed by string. Because the field is readonly, the dictionary reference can only
        /// be set in an initializer or constructor, but entries can still be added and removed.
        /// Dictionary rejects null keys, throws on Add of a key already present, and overwrites the
        /// entry when the indexer is assigned with an existing key.
        /// </summary>
        private readonly Dictionary<string, FeatureLayer> featureLayers;
    }
}
