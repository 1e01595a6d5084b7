/*
 * Key of an STLB reference: a non-nullable ArtIdentifier that defaults to 0, and two nullable
 * numbers.
 */
namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class STLBKeyDto
    {
        public int ArtIdentifier { get; set; }

        public int? ArtIndex { get; set; }

        public int? KindIdentifier { get; set; }
    }
}
