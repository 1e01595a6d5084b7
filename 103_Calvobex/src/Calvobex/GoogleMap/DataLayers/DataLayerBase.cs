using Calvobex.GoogleMap.Events;
using System;

namespace Calvobex.GoogleMap.DataLayers
{
    /// <summary>
    /// Abstract base class for data layers
    /// </summary>
    public abstract class DataLayerBase
    {
        #region Declarations
        private readonly DataFeatureEventRaiser InnerMap;
        #endregion

        #region Constructor

        /// <summary>
        /// DataLayerBase constructor
        /// </summary>
        /// <param name="map">Parent map</param>
        internal DataLayerBase(DataFeatureEventRaiser map)
        {
            this.InnerMap = map;
        }

        #endregion

        #region Event Handler wrappers

        /// <summary>
        /// Raise the data layer feature event
        /// </summary>
        /// <param name="extendedGeometry">the extended geometry (Branch,Point or Polygon</param>
        /// <param name="id">the id (string) for this branch (used to determine if a branch has been changed)</param>
        /// <param name="properties">the properties for this feature</param>
        internal void RaiseDataLayerAddFeatureEvent(dynamic extendedGeometry, string id, dynamic properties)
        {
            InnerMap.DataLayerAddFeature(extendedGeometry, id, properties);
        }

        /// <summary>
        /// Raise the data layer feature remove event (removed by map API)
        /// </summary>
        /// <param name="extendedGeometry">the extended geometry (Branch,Point or Polygon</param>
        /// <param name="id">the id (string) of feature (used to determine if the feature has been changed)</param>
        /// <param name="properties">the properties for this feature</param>
        internal void RaiseDataLayerRemoveFeatureEvent(dynamic extendedGeometry, string id, dynamic properties)
        {
            InnerMap.DataLayerRemoveFeature(extendedGeometry, id, properties);
        }

        /// <summary>
        /// Raise the mouse button event
        /// </summary>
        /// <param name="extendedGeometry">the extended geometry (Branch,Point or Polygon</param>
        /// <param name="id">the id (string) of feature (used to determine if the feature has been changed)</param>
        /// <param name="properties">the properties for this feature</param>
        /// <param name="x">map position X value (pixels)</param>
        /// <param name="y">map position Y value (pixels)</param>
        /// <param name="lat">map's latitude value (degrees)</param>
        /// <param name="lng">map's longitude value (degress)</param>
        /// <param name="buttons">Mouse buttons pressed</param>
        internal void RaiseDataLayerFeatureMouseButtonEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng, MouseButtonOption buttons)
        {
            InnerMap.RaiseDataLayerFeatureMouseButtonEvent(extendedGeometry, id, properties, x, y, lat, lng, buttons);
        }

        /// <summary>
        /// Raise the mouse double-click event
        /// </summary>
        /// <param name="extendedGeometry">the extended geometry (Branch,Point or Polygon</param>
        /// <param name="id">the id (string) of feature (used to determine if the feature has been changed)</param>
        /// <param name="properties">the properties for this feature</param>
        /// <param name="x">map position X value (pixels)</param>
        /// <param name="y">map position Y value (pixels)</param>
        /// <param name="lat">map's latitude value (degrees)</param>
        /// <param name="lng">map's longitude value (degress)</param>
        internal void RaiseDataLayerFeatureMouseDoubleClickEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng)
        {
            InnerMap.DataLayerFeatureMouseDoubleClick(extendedGeometry, id, properties, x, y, lat, lng);
        }

        /// <summary>
        ///  Raise the mouse button down event
        /// </summary>
        /// <param name="extendedGeometry">the extended geometry (Branch,Point or Polygon</param>
        /// <param name="id">the id (string) of feature (used to determine if the feature has been changed)</param>
        /// <param name="properties">the properties for this feature</param>
        /// <param name="x">map position X value (pixels)</param>
        /// <param name="y">map position Y value (pixels)</param>
        /// <param name="lat">map's latitude value (degrees)</param>
        /// <param name="lng">map's longitude value (degress)</param>
        internal void RaiseDataLayerFeatureMouseDownEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng)
        {
            InnerMap.DataLayerFeatureMouseDown(extendedGeometry, id, properties, x, y, lat, lng);
        }

        /// <summary>
        /// Raise the mouse cursor out event
        /// </summary>
        /// <param name="extendedGeometry">the extended geometry (Branch,Point or Polygon</param>
        /// <param name="id">the id (string) of feature (used to determine if the feature has been changed)</param>
        /// <param name="properties">the properties for this feature</param>
        /// <param name="x">map position X value (pixels)</param>
        /// <param name="y">map position Y value (pixels)</param>
        /// <param name="lat">map's latitude value (degrees)</param>
        /// <param name="lng">map's longitude value (degress)</param>
        internal void RaiseDataLayerFeatureMouseOutEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng)
        {
            InnerMap.DataLayerFeatureMouseOut(extendedGeometry, id, properties, x, y, lat, lng);
        }

        /// <summary>
        /// Raise the mouse cursor over event
        /// </summary>
        /// <param name="extendedGeometry">the extended geometry (Branch,Point or Polygon</param>
        /// <param name="id">the id (string) of feature (used to determine if the feature has been changed)</param>
        /// <param name="properties">the properties for this feature</param>
        /// <param name="x">map position X value (pixels)</param>
        /// <param name="y">map position Y value (pixels)</param>
        /// <param name="lat">map's latitude value (degrees)</param>
        /// <param name="lng">map's longitude value (degress)</param>
        internal void RaiseDataLayerFeatureMouseOverEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng)
        {
            InnerMap.DataLayerFeatureMouseOver(extendedGeometry, id, properties, x, y, lat, lng);
        }

        /// <summary>
        /// Raise the mouse up event
        /// </summary>
        /// <param name="extendedGeometry">the extended geometry (Branch,Point or Polygon</param>
        /// <param name="id">the id (string) of feature (used to determine if the feature has been changed)</param>
        /// <param name="properties">the properties for this feature</param>
        /// <param name="x">map position X value (pixels)</param>
        /// <param name="y">map position Y value (pixels)</param>
        /// <param name="lat">map's latitude value (degrees)</param>
        /// <param name="lng">map's longitude value (degress)</param>
        internal void RaiseDataLayerFeatureMouseUpEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng)
        {
            InnerMap.DataLayerFeatureMouseUp(extendedGeometry, id, properties, x, y, lat, lng);
        }
        #endregion

        #region  Base Class Methods

        /// <summary>
        /// Loads map features from a remote GeoJson file
        /// </summary>
        /// <param name="url">remote GeoJson file url</param>
        /// <remarks>Works outside of the bubble</remarks>
        public void LoadGeoJsonFromWeb(string url)
        {
            if (string.IsNullOrEmpty(url))
                return;
            InnerMap.Bridge.EnsureInitialized();
            
            InnerMap.SendMessage(url);
        }
      
        /// <summary>
        /// Loads map features from a local GeoJson file
        /// </summary>
        /// <param name="fullPath">Full local path to GeoJson file</param>
        /// <remarks>Works only when Windows Forms and WPF are set to execute inside the bubble, and when additional AisSetting "asGoogleMapAllowLocalFilesLoad" is set to "True"
        /// This setting is disabled by default</remarks>
        public void LoadGeoJsonFromFile(string fullPath)
        {
            if (string.IsNullOrEmpty(fullPath))
                return;

            string content = System.IO.File.ReadAllText(fullPath);
            content = content.Replace("\n", "");
            InnerMap.Bridge.EnsureInitialized();

            InnerMap.SendStatus(content);
        }

        /// <summary>
        /// Exports the context of the data feature collection as GeoJson string
        /// </summary>
        /// <returns>GeoJson string</returns>
        public string ExportDataFeatureCollectionToGeoJsonString()
        {
            InnerMap.Bridge.EnsureInitialized();
            return InnerMap.SerializeFeatures();
        }

        /// <summary>
        /// Adds a single data feature into the collection
        /// </summary>
        /// <param name="dataFeature">Data feature to be added into the collection</param>
        /// <remarks>Works only when Windows Forms and WPF are set to execute inside the bubble, and when additional AisSetting "asGoogleMapAllowLocalFilesLoad" is set to "True"
        /// This setting is disabled by default</remarks>
        public void AddDataFeature(DataFeature dataFeature)
        {
            //Check if the feature and its geometry are assigned
            if (dataFeature == null || dataFeature.Geometry == null)
                return;

            InnerMap.Bridge.EnsureInitialized();
            var content = InnerMap.DataLayerGetDataFeatureCollectionAsJson(dataFeature).Replace("\r\n", "");
            InnerMap.SendStatus(content);
        }

        /// <summary>
        /// Returns number of features in data feature collection
        /// </summary>
        /// <returns>size of the data feature collection</returns>
        public Int32 GetDataFeatureCollectionCount()
        {
            return InnerMap.Features.Count;
        }

        /// <summary>
        /// Returns the feature specified by index
        /// </summary>
        /// <param name="idx">index of the object to be returned</param>
        /// <returns>reference to the data feature at index, null if none found at index</returns>
        public DataFeature GetDataFeature(Int32 idx)
        {
            DataFeature returnValue = null;
            if (idx >= 0 && (idx < InnerMap.Features.Count == true))
            {
                returnValue = InnerMap.Features[idx];
            }
            return returnValue;
        }

        /// <summary>
        /// Removes the feature object found in the collection under defined index
        /// </summary>
        /// <param name="idx">index of the object to be removed</param>
        public void RemoveDataFeature(Int32 idx)
        {
            if (idx >= 0 && (idx < InnerMap.Features.Count == true))
            {
                InnerMap.RemoveFeature(idx);
            }
        }

        /// <summary>
        /// Clears all features from data layer
        /// </summary>
        /// <remarks>Works only when Windows Forms and WPF are set to execute inside the bubble, and when additional AisSetting "DataLayerLocalFilesAllowed" is set to "True" - This setting is disabled by default</remarks>
        public void ClearDataFeatures()
        {
            InnerMap.DataLayerClear();
        }

        /// <summary>
        ///Overrides style options for a specific data feature
        /// </summary>
        /// <param name="dataFeatureIndex">Index of the data feature</param>
        /// <param name="styleOptions">new DataFeature style options (properties Fill, IconScale, IconUrl, Outline, Visible and ZIndex)</param>
        public void OverrideStyle(Int32 dataFeatureIndex, StyleOptions styleOptions)
        {
            if (styleOptions == null)
                return;

            for (int i = 0; i < InnerMap.Features.Count; i++)
            {
                if (dataFeatureIndex == i)
                {
                    InnerMap.Bridge.EnsureInitialized();
                    InnerMap.ApplyStyle(dataFeatureIndex, styleOptions);
                    return;
                }
            }
        }

        /// <summary>
        /// Sets style for all features on the data layer
        /// </summary>
        /// <param name="styleOptions">New DataFeature style options (properties Fill, IconScale, IconUrl, Outline, Visible and ZIndex)</param>
        public void SetStyle(StyleOptions styleOptions)
        {
            if (styleOptions == null)
                return;

            InnerMap.Bridge.EnsureInitialized();
            InnerMap.DataLayerSetStyle(styleOptions);
        }

        /// <summary>
        /// Reverts style(removes style override) for single data feature on the data layer
        /// </summary>
        /// <param name="dataFeatureIndex">Index of the data feature</param>
        public void RevertStyle(Int32 dataFeatureIndex)
        {
            for (int i = 0; i < InnerMap.Features.Count; i++)
            {
                if (dataFeatureIndex == i)
                {
                    InnerMap.Bridge.EnsureInitialized();
                    InnerMap.SendIndex(dataFeatureIndex);
                    return;
                }
            }
        }
        #endregion

    }
}
