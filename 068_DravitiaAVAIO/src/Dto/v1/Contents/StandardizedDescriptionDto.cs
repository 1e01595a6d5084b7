/*
 * A standardized description: a reference type, a reference string and an optional STLB reference.
 */
namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class StandardizedDescriptionDto
    {
        public StandardReferenceTypeDto StandardReferenceType { get; set; }

        public string StandardReference { get; set; }

        public STLBReferenceDto STLBReference { get; set; }
    }
}
