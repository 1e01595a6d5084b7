using Dravitia.AVA.Contents;
using System.Linq;

namespace Dravitia.AVA.Converter.Shared
{
    public static class PartyInformationUtilities
    {
        /// <summary>
        /// A party whose every field is blank is no party: null, so an empty sheet block adds none.
        /// </summary>
        public static PartyInformation ReturnNullWhenAllEmpty(PartyInformation party)
        {
            var fields = new[] { party.Name, party.Street, party.ZipCode, party.City, party.Country, party.ContactPersonName, party.Email, party.Phone };
            return fields.All(string.IsNullOrWhiteSpace) ? null : party;
        }
    }
}
