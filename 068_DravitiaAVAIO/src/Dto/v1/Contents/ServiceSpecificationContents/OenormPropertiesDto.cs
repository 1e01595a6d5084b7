using AutoMapper;
using System.Linq;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// Holds the OENORM flags of a group or other non-position object, a smaller set than the
    /// position flags.
    /// </summary>
    public class OenormPropertiesDto
    {
        /// <summary>
        /// Is only applicable to OENORM type projects. The other project types don't differentiate
        /// between properties from Static Tenders or Live Tendering Editors
        /// </summary>
        public OenormOriginCodeDto OriginCode { get; set; }

        /// <summary>
        /// Determines, whether the opening text of an object can be freely edited
        /// </summary>
        public bool OpeningTextIsFreeText { get; set; }
    }
}
