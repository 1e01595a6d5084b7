/*
 * Copies the address of a GAEB owner or contractor into a new PartyInformation. With no party or
 * no address, an empty PartyInformation is returned.
 */
using Dravitia.AVA.Contents;
using Dravitia.GAEB.GAEBXML.Schemas.V3_3;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3.ProjectInformation
{
    /// <summary>
    /// Reads a party (contractor CTR or owner OWN) of a GAEB XML file from its address.
    /// </summary>
    public class GetPartyInformation
    {
        /// <summary>
        /// Both constructors store just the address, so Get works the same for owner and
        /// contractor.
        /// </summary>
        private readonly tgAddress _address;

        public GetPartyInformation(tgCTR contractor)
        {
            _address = contractor?.Address;
        }

        public GetPartyInformation(tgOWN owner)
        {
            _address = owner?.Address;
        }

        public PartyInformation Get()
        {
            var party = new PartyInformation();
            if (_address != null)
            {
                // Only Name1 is used as the party name.
                party.Name = _address.Name1;
                party.Street = _address.Street;
                party.ZipCode = _address.PCode;
                party.City = _address.City;
                party.Country = _address.Country;
                party.ContactPersonName = _address.Contact;
                party.Phone = _address.Phone;
                party.Email = _address.Email;
            }
            return party;
        }
    }
}
