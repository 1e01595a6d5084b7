using AutoMapper;
using System.Linq;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// Holds the OENORM-only flags and texts of a position. The short text and its addition both
    /// belong to the item number rather than the general position text.
    /// </summary>
    public class OenormPositionPropertiesDto
    {
        /// <summary>
        /// Is only applicable to OENORM type projects. The other project types don't differentiate
        /// between positions from Static Tenders or Live Tendering Editors
        /// </summary>
        public OenormOriginCodeDto OriginCode { get; set; }

        /// <summary>
        /// Determines, whether the opening text of a position can be freely edited
        /// </summary>
        public bool OpeningTextIsFreeText { get; set; }

        /// <summary>
        /// Determines, whether the position is a main position
        /// </summary>
        public bool IsMainPosition { get; set; }

        /// <summary>
        /// Determines, whether the position is changeable or
        /// represents firm/unchangeable service.
        /// </summary>
        public bool IsUndividedPosition { get; set; }

        /// <summary>
        /// Contains the OENORM 'Kurztext' that is part of the item number.
        /// </summary>
        public string OenormShortText { get; set; }

        /// <summary>
        /// Contains the OENORM text addition that is appended to the item number
        /// </summary>
        public string OenormShortTextAddition { get; set; }
    }
}
