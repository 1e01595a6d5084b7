/*
 * Models one map data feature as an optional geometry, an optional id and a string-to-string
 * property bag, and turns it into a nested dictionary shaped like a GeoJSON Feature for
 * serialization. The Properties dictionary is created once in the constructor and is only emptied
 * afterwards, so code that reads it never has to check for null. Equals and Clear hand the
 * geometry part to the geometry's own Equals and Clear, so how a feature compares and resets
 * depends on how its geometry does.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

using Calvobex.GoogleMap.DataLayers.Geometries;

namespace Calvobex.GoogleMap.DataLayers
{
    public class DataFeature 
    {
        #region Members

            private const string TYPE       = "type";
            private const string FEATURE    = "Feature";
            private const string PROPERTIES = "properties";
            private const string GEOMETRY   = "geometry";

        #endregion

        #region Properties

            #region Geometry

                [DebuggerBrowsable( DebuggerBrowsableState.Never )]
                private Geometry geometry = null;

                /// <summary>
                /// May be null. ToDictionary then leaves out the geometry entry, and Equals matches
                /// the feature only against another feature that also has no geometry.
                /// </summary>
                public Geometry Geometry
                {
                    get { return this.geometry; }
                    set { this.geometry = value; }
                }
            #endregion

            #region Id

                [DebuggerBrowsable( DebuggerBrowsableState.Never )]
                private string id = null;

                public string Id
                {
                    get { return this.id; }
                    set { this.id = value; }
                }
            #endregion

            #region Properties

                [DebuggerBrowsable( DebuggerBrowsableState.Never )]
                private Dictionary<string, string> properties = null;

                /// <summary>
                /// The setter is private and only the constructor assigns it, so callers change the
                /// contents of this one dictionary rather than replacing it.
                /// </summary>
                public Dictionary<string, string> Properties
                {
                    get { return this.properties; }
                    private set { this.properties = value; }
                }
            #endregion


        #endregion

        #region Construct
            
            public DataFeature()
            {
                this.Properties = new Dictionary<string, string>();
            }
            
        #endregion

        #region Common

            #region ToDictionary

                /// <summary>
                /// Builds the object graph for serialization. "type" is always present,
                /// "properties" is added only when at least one property exists, and "geometry"
                /// only when a geometry is set, so a bare feature yields just {"type":"Feature"}.
                /// The Properties dictionary itself goes into the result, so later edits to it show
                /// through. Id is not written.
                /// </summary>
                internal object ToDictionary()
                {
                    Dictionary<string, object> result = new Dictionary<string, object>() { { "type", "Feature" } };

                    if( this.Properties.Count > 0 )
                    {
                        result.Add( "properties", this.Properties );
                    }

                    if( this.Geometry != null )
                    {
                        result.Add( "geometry", this.Geometry.ToSerialize() );
                    }

                    return result;
                }
            #endregion

        #endregion

        #region To clear the values

            /// <summary>
            /// Empties the existing geometry in place and keeps the reference, so Geometry stays
            /// non-null if it was set. Id is left unchanged.
            /// </summary>
            public void Clear()
            {
                if( this.Geometry != null )
                {
                    this.Geometry.Clear();
                }

                this.Properties.Clear();
            }
        #endregion

        #region Gets indicators to compare two objects.
            
            #region Equals

                /// <summary>
                /// Two features are equal when both geometries are null or equal, the ids match by
                /// string value (two null ids count as equal), and the property bags hold the same
                /// keys with the same values. Anything that is not a DataFeature, including null,
                /// gives false.
                /// </summary>
                public override bool Equals(object obj)
                {
                    DataFeature fetute = obj as DataFeature;

                    bool result = fetute != null;

                    if( result )
                    {
                        bool isEqual = false;
                    
                        if( this.Geometry != null )
                        {
                            if( fetute.Geometry != null )
                            {
                                isEqual = this.Geometry.Equals( fetute.Geometry );
                            }
                        }
                        else
                        {
                            if( fetute.Geometry == null )
                            {
                                isEqual = true;
                            }
                        }

                        if( isEqual )
                        {
                            if( this.Id == fetute.Id )
                            {
                                // Equal counts, plus every key of this bag being found in the
                                // other, mean both bags have exactly the same key set without a
                                // second pass. For example, {a:1,b:2} against {a:1,c:2} fails on
                                // the missing key b.
                                if( this.Properties.Count == fetute.Properties.Count )
                                {
                                    foreach( var prop in this.Properties )
                                    {
                                        if( fetute.Properties.ContainsKey( prop.Key ) )
                                        {
                                            // String == compares text, so two distinct string
                                            // instances with the same characters pass.
                                            if( prop.Value != fetute.Properties[ prop.Key ] )
                                            {
                                                return false;
                                            }
                                        }
                                        else
                                        {
                                            return false;
                                        }
                                    }

                                    return true;
                                }
                                else
                                {
                                    return false;
                                }
                            }
                            else
                            {
                                return false;
                            }
                        }
                        else
                        {
                            return false;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }

                /// <summary>
                /// Combines the parts with XOR and skips a null geometry or id. The property bag
                /// contributes the hash code of the dictionary object, not one built from its
                /// entries.
                /// </summary>
                public override int GetHashCode()
                {
                    int result = 0;

                    result ^= this.Properties.GetHashCode();

                    if( this.Geometry != null )
                    {
                        result ^= this.Geometry.GetHashCode();
                    }

                    if( this.Id != null )
                    {
                        result ^= this.Id.GetHashCode();
                    }

                    return result;
                }
            #endregion

        #endregion
    }
}
