/*
 * Holds a place's plus code as a global form and an optional compound form, either given directly
 * or read from a serialized attribute list.
 */
using Calvobex.GoogleMap.Data;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Places
{
    public class PlacePlusCode
    {
        /// <summary>
        /// Global plus-code, e.g. "8FVC9G8F+5W"
        /// </summary>
        public string GlobalCode { get; set; }
        /// <summary>
        /// Compound plus-code
        /// </summary>
        public string CompoundCode { get; set; }

        public PlacePlusCode(string globalCode, string compoundCode = null)
        {
            GlobalCode = globalCode;
            CompoundCode = compoundCode;
        }

        internal PlacePlusCode(string json, uint level)
        {
            var separators = Characters.getSeparators(level);
            // The parsed attributes are read by position: index 0 gives the global code and index
            // 2 the compound code, and a slot equal to the null marker leaves that property null.
            var parsedAttributes = Characters.getParsedAttributes(json, separators);
            GlobalCode = (parsedAttributes[0] != Characters.strNullJson) ? Characters.getUnparsedAttributeText(parsedAttributes[0]) : null;
            CompoundCode = (parsedAttributes[2] != Characters.strNullJson) ? Characters.getUnparsedAttributeText(parsedAttributes[2]) : null;
        }
    }
}
