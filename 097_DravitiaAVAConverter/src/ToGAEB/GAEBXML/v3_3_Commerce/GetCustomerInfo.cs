/*
 * Maps party information onto a GAEB 3.3 customer info element, copying the identifier and address
 * when they exist. It returns null for null input, or when neither value would be serialized, so
 * the caller can leave the element out.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.Converter.ToGAEB.GAEBXML.v3_3;
using Dravitia.GAEB.GAEBXML.Schemas.V3_3;

namespace Dravitia.AVA.Converter.ToGAEB.GAEBXML.v3_3_Commerce
{
    internal static class GetCustomerInfo
    {
        public static tgCustomerInfo Get(PartyInformation input)
        {
            if (input == null)
            {
                return null;
            }

            var output = new tgCustomerInfo();

            // A blank identifier leaves IDNo unset.
            if(!string.IsNullOrWhiteSpace(input.Identifier))
            {
                output.IDNo = input.Identifier;
            }

            var address = GetAddress.Get(input);
            if(address != null)
            {
                output.Address = address;
            }

            // Neither IDNo nor Address would be written.
            if(!output.ShouldSerializeAny())
            {
                return null;
            }

            return output;
        }

        public static bool ShouldSerializeAny(this tgCustomerInfo input)
        {
            return input.ShouldSerializeIDNo()
                || input.ShouldSerializeAddress();
        }
    }
}
