/*
 * Builds a GAEB 3.3 delivery place info element from party information, filling IDNo and Address
 * only when they have values. The result is null when the input is null or the element would end
 * up empty, so no empty element reaches the output.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.Converter.ToGAEB.GAEBXML.v3_3;
using Dravitia.GAEB.GAEBXML.Schemas.V3_3;
using System;

namespace Dravitia.AVA.Converter.ToGAEB.GAEBXML.v3_3_Commerce
{
    internal static class GetDeliveryPlaceInfo
    {
        public static tgDeliveryPlaceInfo Get(PartyInformation input)
        {
            if (input == null)
            {
                return null;
            }

            var output = new tgDeliveryPlaceInfo();

            // A whitespace-only identifier is skipped.
            if (!string.IsNullOrWhiteSpace(input.Identifier))
            {
                output.IDNo = input.Identifier;
            }

            var address = GetAddress.Get(input);
            if (address != null)
            {
                output.Address = address;
            }

            // An element with nothing to serialize is dropped.
            if (!output.ShouldSerializeAny())
            {
                return null;
            }

            return output;
        }

        public static bool ShouldSerializeAny(this tgDeliveryPlaceInfo input)
        {
            return input.ShouldSerializeIDNo()
                || input.ShouldSerializeAddress();
        }
    }
}
