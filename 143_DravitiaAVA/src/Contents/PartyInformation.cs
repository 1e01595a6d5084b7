/*
 * Holds a party's name, identifier, address and contact details as plain strings.
 */
namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// A party of the tender (bidder, buyer): name and address.
    /// </summary>
    public class PartyInformation
    {
        public string Name { get; set; }

        public string Identifier { get; set; }

        public string Street { get; set; }

        public string ZipCode { get; set; }

        public string City { get; set; }

        public string Country { get; set; }

        public string ContactPersonName { get; set; }

        public string Email { get; set; }

        public string Phone { get; set; }

        public PartyInformation Copy()
        {
            // Every member is a string, so this shallow clone gives a copy whose fields can be
            // reassigned without touching the original.
            return (PartyInformation)MemberwiseClone();
        }
    }
}
