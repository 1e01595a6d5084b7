using AutoMapper;
using System.Linq;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// Carries the OENORM-specific flags of a note text; other project types leave this data
    /// unused.
    /// </summary>
    public class OenormNoteTextPropertiesDto
    {
        /// <summary>
        /// Is only applicable to OENORM type projects. The other project types don't differentiate
        /// between text originating from Static Tenders or Live Tendering Editors
        /// </summary>
        public OenormOriginCodeDto OriginCode { get; set; }
}
}
