// GAEB DA XML 3.3: the parties of the trade phases (DA 93-97) that the 3.3 commerce export of 097 fills.
using System.Xml.Serialization;

namespace Dravitia.GAEB.GAEBXML.Schemas.V3_3
{
    public class tgCustomerInfo
    {
        public string IDNo { get; set; }
        public tgAddress Address { get; set; }

        public bool ShouldSerializeIDNo() => !string.IsNullOrEmpty(IDNo);
        public bool ShouldSerializeAddress() => Address != null;
    }

    public class tgDeliveryPlaceInfo
    {
        public string IDNo { get; set; }
        public tgAddress Address { get; set; }

        public bool ShouldSerializeIDNo() => !string.IsNullOrEmpty(IDNo);
        public bool ShouldSerializeAddress() => Address != null;
    }
}
