/*
 * Starts geocoding requests on a map. Each overload runs the begin handler given at construction
 * and validates the request. It then evaluates the shared begin-request script with the request's
 * initialization script, which Initialize(0) builds.
 */
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Geocodings.Requests;
using System;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Geocodings
{
	public sealed class Geocoder
	{
		#region Variables

		private readonly Action _beginHandle;
		private readonly JavaScript.Map _map;

		#endregion

		#region Constructors

		internal Geocoder(Action requestHandler, JavaScript.Map map)
		{
			_beginHandle = requestHandler;
			_map = map;
        }

        #endregion

        #region Methods

        public async Task BeginGeocodingAsync(GeocoderPlaceIdRequest request)
		{
			// The handler runs before validation, so it has already run if Validate throws.
			_beginHandle();
			request.Validate();
			await _map.EvaluateScriptAsync(Resources.Geocoder_BeginRequestAsync, request.Initialize(0));
		}

		public async Task BeginGeocodingAsync(GeocoderLocationRequest request)
		{
			_beginHandle();
			request.Validate();
			await _map.EvaluateScriptAsync(Resources.Geocoder_BeginRequestAsync, request.Initialize(0));
		}

		public async Task BeginGeocodingAsync(GeocoderAddressRequest request)
		{
			_beginHandle();
			request.Validate();
			await _map.EvaluateScriptAsync(Resources.Geocoder_BeginRequestAsync, request.Initialize(0));
		}

		#endregion
	}
}
