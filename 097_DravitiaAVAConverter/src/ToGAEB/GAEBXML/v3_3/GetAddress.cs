using Dravitia.AVA.Contents;
using Dravitia.GAEB.GAEBXML.Schemas.V3_3;

namespace Dravitia.AVA.Converter.ToGAEB.GAEBXML.v3_3
{
    internal static class GetAddress
    {
        /// <summary>
        /// The address of a party for GAEB XML 3.3; null for no party or one without any address field.
        /// </summary>
        public static tgAddress Get(PartyInformation input)
        {
            if (input == null)
            {
                return null;
            }
            var fields = new[] { input.Name, input.Street, input.ZipCode, input.City, input.Country, input.ContactPersonName, input.Phone, input.Email };
            if (System.Array.TrueForAll(fields, string.IsNullOrWhiteSpace))
            {
                return null;
            }
            return new tgAddress { Name1 = input.Name, Street = input.Street, PCode = input.ZipCode, City = input.City, Country = input.Country, Contact = input.ContactPersonName, Phone = input.Phone, Email = input.Email };
        }
    }
}
