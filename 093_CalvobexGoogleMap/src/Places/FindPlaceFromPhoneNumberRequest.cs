// Request of PlacesService.BeginPlacesServiceAsync(FindPlaceFromPhoneNumberRequest) (no file declared it; written
// from its caller and FindPlaceFromQueryRequest): a place looked up by its phone number.
using System.Collections.Generic;
using Calvobex.GoogleMap.Cultures;

namespace Calvobex.GoogleMap.Places
{
    public class FindPlaceFromPhoneNumberRequest : PlaceRequest
    {
        public List<string> Fields { get; set; }

        /// <summary>The phone number in international format, e.g. "+49 89 123456".</summary>
        public string PhoneNumber { get; set; }

        public FindPlaceFromPhoneNumberRequest(List<string> fields, string phoneNumber, ECultureType? preferredCultureInResults = null)
            : base(preferredCultureInResults)
        {
            Fields = fields;
            PhoneNumber = phoneNumber;
        }

        public override void Validate()
        {
            ParameterValidations.ValidateNullParameter(PhoneNumber, "PhoneNumber");
        }
    }
}
