/*
 * Defines three geocoder request kinds, keyed by an address, a LatLng location or a place id, on
 * an abstract base that holds the optional bounds, component restrictions and region they all
 * share. Each subclass overrides Validate to check only its own key and throws
 * NoNullAllowedException when that key is missing. The shared fields are never validated. The
 * properties read and write their fields directly, with no checks. The backing fields are hidden
 * from the debugger, so only the properties show there.
 */
namespace Calvobex.GoogleMap.Geocoding.Requests
{
  using Calvobex.GoogleMap.GeoData;
  using System.Data;
  using System.Diagnostics;

  public class GeocoderAddressRequest : GeocoderRequest
  {
    [System.Diagnostics.DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string address;

    public string Address
    {
      get
      {
        return this.address;
      }
      set
      {
        this.address = value;
      }
    }

    /// <summary>
    /// An address of null or "" fails, but whitespace-only text passes, since only IsNullOrEmpty is
    /// tested.
    /// </summary>
    public override void Validate ()
    {
      if (!string.IsNullOrEmpty(this.Address))
        return;
      throw new NoNullAllowedException(StringLookup.hyy ("", 59842));
    }
  }

  public class GeocoderLocationRequest : GeocoderRequest
  {
    [System.Diagnostics.DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Calvobex.GoogleMap.GeoData.LatLng location;

    public Calvobex.GoogleMap.GeoData.LatLng Location
    {
      get
      {
        return this.location;
      }
      set
      {
        this.location = value;
      }
    }

    public override void Validate ()
    {
      // Only a null reference is rejected, and the coordinates inside the LatLng are not checked.
      if (this.Location != null)
        return;
      throw new NoNullAllowedException(StringLookup.hyy ("", 63578));
    }
  }

  public class GeocoderPlaceIdRequest : GeocoderRequest
  {
    [System.Diagnostics.DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string placeId;

    public string PlaceId
    {
      get
      {
        return this.placeId;
      }
      set
      {
        this.placeId = value;
      }
    }

    public override void Validate ()
    {
      // Same rule as the address request: a null or empty place id throws, and whitespace passes.
      if (!string.IsNullOrEmpty(this.PlaceId))
        return;
      throw new NoNullAllowedException(StringLookup.hyy ("", 60947));
    }
  }

  public abstract class GeocoderRequest
  {
    [System.Diagnostics.DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LatLngBounds bounds;
    [System.Diagnostics.DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private GeocoderComponentRestrictions componentRestrictions;
    [System.Diagnostics.DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string region;

    public LatLngBounds Bounds
    {
      get
      {
        return this.bounds;
      }
      set
      {
        this.bounds = value;
      }
    }

    public GeocoderComponentRestrictions ComponentRestrictions
    {
      get
      {
        return this.componentRestrictions;
      }
      set
      {
        this.componentRestrictions = value;
      }
    }

    public string Region
    {
      get
      {
        return this.region;
      }
      set
      {
        this.region = value;
      }
    }

    public abstract void Validate ();
  }
}
