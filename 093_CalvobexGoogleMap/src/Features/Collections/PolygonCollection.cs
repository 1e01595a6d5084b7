using System.Threading.Tasks;
using System.Collections.Generic;
using System.Linq;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Features.Collections
{
    public sealed partial class PolygonCollection
    {
        // Properties
        internal PolygonLayer PolygonLayer { get; private set; }

        /// <summary>
        /// The list position of each polygon is the same index the script calls use to address it
        /// on the map, so every add and remove here must happen at the same time as the matching
        /// map call, or later indexes point at the wrong shape.
        /// </summary>
        internal List<Polygon> Polygons { get; private set; }

        // Constructor
        internal PolygonCollection(PolygonLayer polygonLayer)
        {
            // The layer supplies the web view, the layer id and the default settings that every
            // map call in this class depends on.
            PolygonLayer = polygonLayer;
            // A new collection always starts empty; polygons only enter it through
            // AddPolygonToCollectionAndTheMapAsync, after the map has accepted them.
            Polygons = new List<Polygon>();
        }

        // Indexer
        public Polygon this[int i] => Polygons[i];

        // Public methods

        /// <summary>
        ///     Gets the number of items contained in the <see cref="PolygonCollection"/>.
        /// </summary>
        public int Count => Polygons.Count;

        /// <summary>
        /// Asynchronously adds a polygon to the collection and immediately displays it on the map.
        /// </summary>
        ///
        /// <param name="polygon">Polygon object to be added to the collection.</param>
        ///
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">Thrown when the PolygonLayer instance is null.</exception>
        /// 
        public async Task AddAsync(Polygon polygon)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // The polygon keeps whatever display mode and settings it already holds; when it has
            // none for its mode, the layer defaults are used when it is drawn.
            await AddPolygonToCollectionAndTheMapAsync(polygon);
        }

        /// <summary>
        /// Asynchronously adds a polygon to the collection and immediately displays it on the map.
        /// </summary>
        /// 
        /// <param name="polygon">Polygon object to be added to the collection.</param>
        /// <param name="displayMode">A <see cref="EFeatureDisplayMode"/> that specifies the display mode of the polygon.</param>
        /// <param name="displaySettings">A <see cref="PolygonDisplaySettings"/> that specifies display settings of the polygon.</param>
        /// <param name="highlightDisplaySettings">A <see cref="PolygonDisplaySettings"/> that specifies display settings of the polygon's "highlight" display mode.</param>
        /// 
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">Thrown when the PolygonLayer instance is null.</exception>
        public async Task AddAsync(
            Polygon polygon,
            EFeatureDisplayMode displayMode,
            PolygonDisplaySettings displaySettings,
            PolygonDisplaySettings highlightDisplaySettings)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // The mode is set before the settings so that the add step looks up the settings of
            // this mode when it draws the polygon.
            polygon.DisplayMode = displayMode;

            // Both modes get their settings now, so a later switch to highlight already has
            // settings to show, without another call.
            polygon.SetDisplaySettings(EFeatureDisplayMode.Display, displaySettings);
            // A null value here makes the highlight mode fall back to the layer defaults whenever
            // that mode is drawn.
            polygon.SetDisplaySettings(EFeatureDisplayMode.Highlight, highlightDisplaySettings);

            await AddPolygonToCollectionAndTheMapAsync(polygon);
        }

        /// <summary>
        /// Asynchronously sets the display settings of the polygon at the specified index in the collection and applies
        /// immediately the changes. This means if the polygon might be displayed according to these settings
        /// the changes are visible immediately.
        /// </summary>
        ///
        /// <param name="polygonIndex">The index of the polygon for which to set the display settings.</param>
        /// <param name="displayMode">
        /// A <see cref="EFeatureDisplayMode"/> that specifies the display mode to which
        /// the specified display settings shall be assigned.
        /// </param>
        /// <param name="displaySettings">A <see cref="PolygonDisplaySettings"/> that contains the display settings to be assigned.</param>
        ///
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task SetDisplaySettingsAsync(
            int polygonIndex, 
            EFeatureDisplayMode displayMode,
            PolygonDisplaySettings displaySettings)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // The polygon object changes first and the map is redrawn from it, so the map only
            // shows the new settings if the given mode is the polygon's current mode.
            await SetPolygonDisplaySettingsAndApplyIfPolygonOnTheMap(
                polygonIndex,
                displayMode,
                displaySettings);
        }

        /// <summary>
        /// Asynchronously sets the display mode of the polygon at the specified index in the collection and applies
        /// immediately the changes. This means if the polygon is currently displayed and the specified
        /// display mode has different display settings, then the changes are visible immediately.
        /// </summary>
        ///
        /// <param name="polygonIndex">The index of the polygon for which to set the display mode.</param>
        /// <param name="displayMode">The display mode to be assigned.</param>
        /// 
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task SetDisplayModeAsync(int polygonIndex, EFeatureDisplayMode displayMode)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // Only the mode changes here; the map is then redrawn with the settings stored for
            // that mode, or the layer defaults when there are none.
            Polygons[polygonIndex].DisplayMode = displayMode;

            // An index outside the list throws here, after the mode has already been changed on
            // the polygon.
            await UpdatePolygonDisplaySettingsOnTheMapAsync(polygonIndex);
        }

        /// <summary>
        /// Asynchronously sets the paths that determine the polygon's shape of the polygon at the specified index in 
        /// the collection and applies immediately the changes.
        /// </summary>
        ///
        /// <param name="polygonIndex">The index of the polygon for which to set the path.</param>
        /// <param name="paths">
        /// A collection of <see cref="GeoData.Path"/> objects specifying the polygon's shape.
        /// 
        /// There must be at least one point in the collection.
        /// 
        /// The path is automatically closed by the polygon drawing algorithm,
        /// so must start and end at the same point.
        /// </param>
        /// 
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task SetPathsAsync(int polygonIndex, List<Path> paths)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // The polygon's old paths are only replaced after the map call returns, so a failing
            // script call leaves the stored shape as it was.
            await SetPolygonPathsAndApplyIfPolygonIsOnTheMap(
                polygonIndex,
                paths);
        }
        
        /// <summary>
        /// Asynchronously removes the polygon at the specified index from the collection and immediately removes
        /// it from the map if it is displayed.
        /// </summary>
        /// 
        /// <param name="polygonIndex">The index of the polygon to remove.</param>
        ///
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task RemoveAsync(int polygonIndex)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // After removal every later polygon moves down by one; for example, after removing
            // index 1 from three polygons, the one at index 2 is then reached as index 1.
            await RemovePolygonFromCollectionAndTheMapAsync(polygonIndex);
        }

        /// <summary>
        /// Asynchronously removes all polygons in the collection and immediately removes
        /// it from the map if any is displayed.
        /// </summary>
        /// 
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        public async Task RemoveAllAsync()
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // With an empty collection the map call is still made, and the list simply stays
            // empty.
            await RemoveAllPolygonsFromCollectionAndTheMapAsync();
        }

        /// <summary>
        /// Asynchronously sets whether the polygon at the specified index will be inspectable 
        /// and immediately applies the changes.
        /// </summary>
        ///
        /// <param name="polygonIndex">The index of the polygon for which to set the value.</param>
        /// <param name="inspectable"><see langword="true"/> to set the polygon as inspectable; otherwise, <see langword="false"/>.</param>
        ///
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task SetInspectableAsync(int polygonIndex, bool inspectable)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // The map is updated first and the stored flag second, so the flag only changes once
            // the script call has finished without an error.
            await SetPolygonInspectableAndApplyIfPolygonOnTheMap(
                polygonIndex,
                inspectable
            );
        }

        /// <summary>
        /// Asynchronously sets whether the polygon at the specified index will be clickable
        /// and immediately applies the changes.
        /// </summary>
        ///
        /// <param name="polygonIndex">The index of the polygon for which to set the value.</param>
        /// <param name="clickable"><see langword="true"/> to set the polygon as clickable; otherwise, <see langword="false"/>.</param>
        ///
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task SetClickableAsync(int polygonIndex, bool clickable)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // Same order as the other setters: the map first, then the stored flag.
            await SetPolygonClickableAndApplyIfPolygonOnTheMap(
                polygonIndex,
                clickable
            );
        }

        /// <summary>
        /// Asynchronously sets whether the polygon at the specified index will be double clickable
        /// and immediately applies the changes.
        /// </summary>
        ///
        /// <param name="polygonIndex">The index of the polygon for which to set the value.</param>
        /// <param name="doubleClickable"><see langword="true"/> to set the polygon as double clickable; otherwise, <see langword="false"/>.</param>
        ///
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task SetDoubleClickableAsync(int polygonIndex, bool doubleClickable)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // Same order as the other setters: the map first, then the stored flag.
            await SetPolygonDoubleClickableAndApplyIfPolygonOnTheMap(
                polygonIndex,
                doubleClickable
            );
        }

        /// <summary>
        /// Asynchronously sets whether the polygon at the specified index will be visible
        /// and immediately applies the changes.
        /// </summary>
        ///
        /// <param name="polygonIndex">The index of the polygon for which to set the value.</param>
        /// <param name="visible"><see langword="true"/> to set the polygon as visible; otherwise, <see langword="false"/>.</param>
        /// 
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task SetVisibleAsync(int polygonIndex, bool visible)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // Hiding keeps the polygon in the collection and on the map, so its index stays the
            // same.
            await SetPolygonVisibleAndApplyIfPolygonOnTheMap(
                polygonIndex,
                visible
            );
        }

        /// <summary>
        /// Asynchronously sets the z-index of the polygon at the specified index
        /// and immediately applies the changes.
        /// </summary>
        /// 
        /// <param name="polygonIndex">The index of the polygon for which to set the value.</param>
        /// <param name="zIndex">
        /// Number that specifies the z-index of the polygon.
        /// 
        /// Negative values are ignored.
        /// 
        /// If the polygon has the same z-index as a marker or another polygon, 
        /// the newly added feature will be placed behind the other feature.
        /// </param>
        ///
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception> 
        public async Task SetZIndexAsync(int polygonIndex, int zIndex)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // A negative z-index is dropped without notice and without any map call; zero is still
            // accepted.
            if (zIndex < 0)
                return;

            // Same order as the other setters: the map first, then the stored value.
            await SetPolygonZIndexAndApplyIfPolygonOnTheMap(
                polygonIndex,
                zIndex
            );
        }

        /// <summary>
        /// Asynchronously sets whether the polygon at the specified index will be draggable
        /// and immediately applies the changes.
        /// </summary>
        ///
        /// <param name="polygonIndex">The index of the polygon for which to set the value.</param>
        /// <param name="draggable"><see langword="true"/> to set the polygon as draggable; otherwise, <see langword="false"/>.</param>
        ///
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task SetDraggableAsync(int polygonIndex, bool draggable)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // Same order as the other setters: the map first, then the stored flag.
            await SetPolygonDraggableAndApplyIfPolygonOnTheMap(
                polygonIndex,
                draggable
            );
        }

        /// <summary>
        /// Asynchronously sets whether the polygon at the specified index will be editable
        /// and immediately applies the changes.
        /// </summary>
        ///
        /// <param name="polygonIndex">The index of the polygon for which to set the value.</param>
        /// <param name="editable"><see langword="true"/> to set the polygon as editable; otherwise, <see langword="false"/>.</param>
        ///
        /// <returns>The task object representing the asynchronous operation.</returns>
        /// 
        /// <exception cref="DataNotSupportedException">
        /// Thrown when the polygon at the specified index is not contained in the collection.
        /// </exception>
        public async Task SetEditableAsync(int polygonIndex, bool editable)
        {
            //check if the polygon layer exists on the map to support this call:
            PolygonLayer.CheckIfFeatureLayerIsOnTheMap();

            // Same order as the other setters: the map first, then the stored flag.
            await SetPolygonEditableAndApplyIfPolygonOnTheMap(
                polygonIndex,
                editable
            );
        }
    }
}
