namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// A party of the tender (bidder, buyer): name and address.
    /// </summary>
    public class PartyInformation
    {
        public string Name { get; set; }

        public string ZipCode { get; set; }

        public PartyInformation Copy()
        {
            return new PartyInformation { Name = Name, ZipCode = ZipCode };
        }
    }
}
